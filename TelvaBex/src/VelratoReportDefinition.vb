' Parses and validates a JSON report definition (source, time range, columns, metrics, grouping,
' sort, filters, layout and chart) into one VelratoReportDefinition, collecting Arabic error
' messages rather than stopping at the first problem. Parse checks the envelope through
' SilaReportStudioPolicy and then calls ParseCore, which fills the definition section by section.
' The four source kinds follow different rules: analysis and query carry raw SQL and reject most
' outside shaping, while semantic and catalog name a dataset or report key. The caller gets the
' definition together with the error list, and Ok is true only when that list is empty.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

''' <summary>
''' تعريف تقرير بصيغة JSON: المصدر والفترة والأعمدة والقياسات والتجميع والترتيب
''' والمرشحات والتخطيط والرسم. يُحلَّل ويُتحقق منه قبل التشغيل.
''' </summary>
Public NotInheritable Class VelratoReportDefinition
    ''' <summary>
    ''' The only version ParseCore accepts; a "v" field holding any other integer adds an error but
    ''' parsing continues.
    ''' </summary>
    Public Const CurrentVersion As Integer = 1
    ' حدود التعريف المحلل.
    Public Const MaxColumns As Integer = 40
    Public Const MaxMetrics As Integer = 20
    Public Const MaxGroupBy As Integer = 5
    Public Const MaxSort As Integer = 5
    Public Const MaxFilters As Integer = 12
    Public Const MaxHaving As Integer = 8
    Public Const MinLimit As Integer = 1
    Public Const MaxLimit As Integer = 5000

#Region "أنواع المصدر"
    ''' <summary>
    ''' Holds the parsed "v" field, set only when the JSON token is an integer.
    ''' </summary>
    Public Property V As Integer
    Public Property Title As String
    ''' <summary>
    ''' Must end up as one of the four kinds listed here; any other value adds an error but parsing
    ''' continues.
    ''' </summary>
    Public Property SourceKind As String          ' semantic | catalog | query | analysis
    ''' <summary>
    ''' For catalog sources this holds report_key, for semantic sources dataset_id; for query and
    ''' analysis sources it holds the fixed FreeQueryKey or AnalysisKey.
    ''' </summary>
    Public Property SourceKey As String           ' dataset_id أو report_key
    ' الاستعلام الحر: SourceKey ثابت FreeQueryKey والنص الفعلي في FreeQuerySql.
    Public Const FreeQueryKey As String = "free_query"
    ''' <summary>
    ''' Upper bound on the SQL text length, shared by query and analysis sources.
    ''' </summary>
    Public Const FreeQueryMaxSql As Integer = 8000
    Public Property FreeQuerySql As String
    ' شرح التقرير: نص اختياري محفوظ مع التعريف.
    Public Property Narrative As String
    Public Const FreeQueryMaxPurpose As Integer = 200
    Public Property FreeQueryPurpose As String

    ''' <summary>
    ''' ParseCore replaces a missing or non-object value with an empty JObject, so readers never see
    ''' Nothing here.
    ''' </summary>
    Public Property Params As JObject              ' مرشحات المصدر
#End Region

#Region "النطاق الزمني"
    Public Property Period As VelratoReportPeriod
    Public Property Years As New List(Of Integer)
    Public Property AllYears As Boolean
    ''' <summary>
    ''' True when all years were requested or at least one specific year was parsed from the source.
    ''' </summary>
    Public ReadOnly Property YearsRequested As Boolean
        Get
            Return AllYears OrElse Years.Count > 0
        End Get
    End Property
#End Region

    Friend Property ExcludeClosingJournal As Boolean
    Friend Property ExcludeOpeningJournal As Boolean

#Region "قالب التقرير"
    Public Property Columns As New List(Of SilaReportColumn)
    Public Property Metrics As New List(Of SilaReportMetric)
    Public Property GroupBy As New List(Of String)
    ' مفتاح الحقل والاتجاه (asc | desc).
    Public Property Sort As New List(Of Tuple(Of String, String))
    Public Property Filters As New List(Of SilaReportFilter)
    Public Property Having As New List(Of SilaReportFilter)
    ''' <summary>
    ''' Has a value only when "limit" was an integer between MinLimit and MaxLimit.
    ''' </summary>
    Public Property Limit As Integer?
    Public Property Orientation As String = "portrait"   ' portrait | landscape
    Public Property Paper As String = "A4"               ' A4 | A5
#End Region

#Region "الرسم"
    Public Property ShowTotals As Boolean = True
    Public Property ChartType As String
    Public Property ChartCategoryKey As String
    Public Property ChartValueKeys As New List(Of String)
    ''' <summary>
    ''' A deep copy of the input JSON, so later edits to the caller's object do not show up here.
    ''' </summary>
    Public Property Raw As JObject
#End Region

#Region "إنشاء التعريف"
    ''' <summary>
    ''' تحليل التعريف وإرجاع ما ثبت فيه مع أخطاء صريحة معرَّبة.
    ''' </summary>
    Public Shared Function Parse(json As JObject) As SilaReportDefinitionResult
        Dim errors As New List(Of String)
        ' Only argument, cast, format and overflow exceptions raised during parsing become the
        ' single generic error; any other exception still propagates. An oversized "v" reaching
        ' CInt, for example, lands here as an OverflowException.
        Try
            SilaReportStudioPolicy.ValidateEnvelope(json, errors)
            ' Envelope errors stop parsing before ParseCore runs, so Definition is Nothing in this
            ' case.
            If errors.Count > 0 Then Return SilaReportDefinitionResult.Fail(Nothing, errors)
            Return ParseCore(json)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse
                                   TypeOf ex Is InvalidCastException OrElse
                                   TypeOf ex Is FormatException OrElse
                                   TypeOf ex Is OverflowException
            errors.Add("تعريف التقرير يحتوي قيمة غير صالحة.")
            Return SilaReportDefinitionResult.Fail(Nothing, errors)
        End Try
    End Function

    Private Shared Function ParseCore(json As JObject) As SilaReportDefinitionResult
        Dim errors As New List(Of String)
        Dim d As New VelratoReportDefinition()
        If json Is Nothing Then
            errors.Add("لا يوجد تعريف.")
            Return SilaReportDefinitionResult.Fail(d, errors)
        End If
        ' Raw is cloned before any validation, so it holds the full input even when the result is
        ' later reported as failed.
        d.Raw = DirectCast(json.DeepClone(), JObject)

        Dim vv = json("v")
        If vv Is Nothing OrElse vv.Type <> JTokenType.Integer Then
            errors.Add("v مطلوب كرقم صحيح؛ الإصدار الأساسي v:1.")
        Else
            ' The Long is narrowed with CInt; a value beyond Integer range throws
            ' OverflowException, which Parse turns into the generic error.
            d.V = CInt(vv.Value(Of Long)())
            If d.V <> CurrentVersion Then errors.Add("إصدار التعريف غير مدعوم؛ المتوقع v:1.")
        End If

        d.Title = VelratoReportText.TrimTo(json.Value(Of String)("title"), 160)
        ' الشرح اختياري؛ إن وُجد فنص لا يتجاوز 1500 حرف.
        If json("narrative") IsNot Nothing AndAlso
            json("narrative").Type <> JTokenType.Null Then
            ' A narrative that is present but null is skipped. Any non-string value, or a string
            ' longer than 1500 characters, is rejected, and the length check runs before trimming.
            If json("narrative").Type <> JTokenType.String OrElse
                CStr(json("narrative")).Length > 1500 Then
                errors.Add("شرح التقرير (narrative) نص لا يتجاوز " &
                           (1500).ToString(CultureInfo.InvariantCulture) & " حرفًا.")
            Else
                d.Narrative = CStr(json("narrative")).Trim()
            End If
        End If
        If String.IsNullOrWhiteSpace(d.Title) Then errors.Add("العنوان مطلوب.")

        ' A missing or non-object source is the one structural error that ends ParseCore early,
        ' because every branch below reads from it.
        Dim source = TryCast(json("source"), JObject)
        If source Is Nothing Then
            errors.Add("source مطلوب ككائن.")
            Return SilaReportDefinitionResult.Fail(d, errors)
        End If
        d.SourceKind = VelratoReportText.TrimTo(source.Value(Of String)("kind"), 16)
        If d.SourceKind <> "semantic" AndAlso d.SourceKind <> "catalog" AndAlso d.SourceKind <> "query" AndAlso d.SourceKind <> AnalysisKey Then
            errors.Add("نوع مصدر التقرير غير مدعوم.")
        End If
        ' Analysis sources take only SQL and an optional purpose. Their SourceKey is forced to
        ' AnalysisKey, and a non-blank report_key or dataset_id is an error.
        If d.SourceKind = AnalysisKey Then
            ' التحليل الحر: نص SQL بلا report_key ولا dataset_id.
            Dim reportKey = source.Value(Of String)("report_key")
            Dim datasetId = source.Value(Of String)("dataset_id")
            If (reportKey IsNot Nothing AndAlso reportKey.Trim() <> "") OrElse
               (datasetId IsNot Nothing AndAlso datasetId.Trim() <> "") Then
                errors.Add("التحليل الحر لا يقبل report_key ولا dataset_id.")
            End If
            d.SourceKey = VelratoReportDefinition.AnalysisKey
            d.FreeQuerySql = source.Value(Of String)("sql")
            d.FreeQueryPurpose = VelratoReportText.TrimTo(source.Value(Of String)("purpose"),
                FreeQueryMaxPurpose)
            If String.IsNullOrWhiteSpace(d.FreeQuerySql) Then
                errors.Add("sql مطلوب للتحليل الحر.")
            End If
            If d.FreeQuerySql IsNot Nothing AndAlso d.FreeQuerySql.Length > FreeQueryMaxSql Then
                errors.Add("نص الاستعلام أطول من الحد (" & FreeQueryMaxSql.ToString(CultureInfo.InvariantCulture) & ").")
            End If
            ' بارامترات التحليل الحر: date_from و date_to فقط.
            Dim srcParams = TryCast(source("params"), JObject)
            ' Analysis params may hold only date_from and date_to. Every metric must also use sum:
            ' a metric whose aggregate is missing compares as unequal to "sum" and is rejected
            ' too.
            If srcParams IsNot Nothing AndAlso srcParams.Properties().Any(Function(p) p.Name <> "date_from" AndAlso p.Name <> "date_to") Then
                errors.Add("التحليل الحر يقبل date_from و date_to فقط؛ بقية الشروط داخل الاستعلام.")
            End If
            ' القياسات في التحليل الحر مجاميع أسفل الجدول (sum) فقط.
            If VelratoReportDefinition.ObjectsOf(json("metrics")).Any(Function(m) m.Value(Of String)("aggregate") <> "sum") Then
                errors.Add("التحليل الحر يقبل مجاميع أسفل الجدول (sum) فقط؛ بقية الحساب داخل الاستعلام.")
            End If
            ' التجميع والمرشحات والحد والترتيب تُكتب داخل الاستعلام.
            Dim forbidden = New String() {"group_by", "filters", "having", "limit",
                                          "sort"}
            ' Null values and empty arrays are tolerated here. For example, "sort": [] passes, but
            ' "limit": 10 or a non-empty "filters" array adds an error naming that key.
            For Each k In forbidden
                Dim tk = json(k)
                If tk IsNot Nothing AndAlso tk.Type <> JTokenType.Null AndAlso
                    Not (TypeOf tk Is JArray AndAlso DirectCast(tk, JArray).Count = 0) Then
                    errors.Add("التحليل الحر لا يقبل " & k & "؛ ضعه داخل الاستعلام.")
                End If
            Next
        ElseIf d.SourceKind = "query" Then
            ' تقرير الاستعلام الحر: نص SQL بلا مرشحات خارجية؛ الشروط داخل الاستعلام.
            Dim reportKey = source.Value(Of String)("report_key")
            Dim datasetId = source.Value(Of String)("dataset_id")
            If (reportKey IsNot Nothing AndAlso reportKey.Trim() <> "") OrElse
               (datasetId IsNot Nothing AndAlso datasetId.Trim() <> "") Then
                errors.Add("الاستعلام الحر لا يقبل report_key ولا dataset_id.")
            End If
            ' Query sources share the SQL rules of analysis sources but are stricter about outside
            ' conditions: any non-empty params object is rejected.
            d.SourceKey = VelratoReportDefinition.FreeQueryKey
            d.FreeQuerySql = source.Value(Of String)("sql")
            d.FreeQueryPurpose = VelratoReportText.TrimTo(source.Value(Of String)("purpose"), FreeQueryMaxPurpose)
            If String.IsNullOrWhiteSpace(d.FreeQuerySql) Then
                errors.Add("sql مطلوب للاستعلام الحر.")
            End If
            If d.FreeQuerySql IsNot Nothing AndAlso d.FreeQuerySql.Length > FreeQueryMaxSql Then
                errors.Add("نص الاستعلام الحر أطول من الحد (" & FreeQueryMaxSql.ToString(CultureInfo.InvariantCulture) & ").")
            End If
            ' الفترة النسبية تعتمد على حقل زمني في الاستعلام؛ غير مدعومة عمدًا.
            If source("period") IsNot Nothing Then
                ' The check tests for presence only, so even "period": null is rejected, since the
                ' indexer returns a null token rather than Nothing.
                errors.Add("الفترة النسبية غير مدعومة للاستعلام الحر؛ ضع التاريخ داخل الاستعلام.")
            End If
            Dim srcParamsFq = TryCast(source("params"), JObject)
            If srcParamsFq IsNot Nothing AndAlso srcParamsFq.Count > 0 Then
                errors.Add("الاستعلام الحر لا يقبل مرشحات خارجية؛ ضع الشروط داخل الاستعلام.")
            End If
        Else
            Dim reportKey = source.Value(Of String)("report_key")
            Dim datasetId = source.Value(Of String)("dataset_id")
            ' Supplying both keys is an error even when one is empty. The key actually kept
            ' depends on the kind: catalog reads report_key and semantic reads dataset_id.
            If reportKey IsNot Nothing AndAlso datasetId IsNot Nothing Then
                errors.Add("حدد مصدرًا واحدًا: report_key أو dataset_id.")
            End If
            d.SourceKey = VelratoReportText.TrimTo(If(d.SourceKind = "catalog", reportKey,
                datasetId), 120)
            If String.IsNullOrWhiteSpace(d.SourceKey) Then
                errors.Add("dataset_id مطلوب للمصدر الدلالي.")
            End If
            ' Only semantic sources may list years. Catalog sources reject the field, and query or
            ' analysis sources never reach this branch.
            If source("years") IsNot Nothing Then
                If d.SourceKind = "catalog" Then
                    errors.Add("هذا المصدر يقرأ السنة الحالية فقط.")
                Else
                    Dim ys = SilaReportStudioYears.ParseYears(source, errors)
                    d.Years.AddRange(ys.Years)
                    d.AllYears = ys.AllYears
                End If
            End If
        End If

        ' This check applies to every source kind.
        If source("relationships") IsNot Nothing Then
            errors.Add("relationships غير مدعومة في هذه الشريحة؛ العلاقات تُسجَّل مسبقًا لا يختارها التعريف.")
        End If

        ' For analysis sources this keeps the date_from and date_to object checked above; for
        ' query sources a non-empty object has already produced an error.
        d.Params = TryCast(source("params"), JObject)
        If d.Params Is Nothing Then d.Params = New JObject()
        ' الفترة النسبية لا تنطبق على الاستعلام الحر.
        If d.SourceKind <> "query" Then
            ' Query sources skip this call and leave Period as Nothing.
            d.Period = VelratoReportPeriod.Parse(source("period"), errors)
        End If

        ' Ordinal comparison means keys that differ only in case, such as "Amount" and "amount",
        ' count as two distinct columns.
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        For Each c In ObjectsOf(json("columns"))
            If d.Columns.Count >= MaxColumns Then
                errors.Add("عدد الأعمدة يتجاوز الحد (" & MaxColumns & ").")
                Exit For
            End If
            Dim key = VelratoReportText.TrimTo(c.Value(Of String)("key"), 80)
            ' A key must start with a letter or underscore followed by letters, digits or
            ' underscores. "net_total" passes, while "2nd_col" or "net-total" is rejected.
            ' Rejected columns are not added, so they do not count toward MaxColumns.
            If String.IsNullOrWhiteSpace(key) OrElse
                Not Regex.IsMatch(key, "^[A-Za-z_][A-Za-z0-9_]{0,79}$") OrElse
                Not seen.Add(key) Then
                errors.Add("عمود مكرر أو فارغ.")
                Continue For
            End If
            ' A missing "visible" value defaults to True.
            Dim b As New SilaReportColumn() With {
                .Key = key,
                .Caption = VelratoReportText.TrimTo(c.Value(Of String)("caption"), 120),
                .Visible = If(c.Value(Of Boolean?)("visible"), True),
                .Format = VelratoReportText.TrimTo(c.Value(Of String)("format"), MaxColumns),
                .Bucket = VelratoReportText.TrimTo(c.Value(Of String)("bucket"), 10)
            }
            Dim exprToken = c("expression")
            If exprToken IsNot Nothing Then
                ' The position variable starts at 0 for each column and is passed by reference
                ' into VelratoReportExpression.Parse.
                Dim p = 0
                b.Expression = VelratoReportExpression.Parse(exprToken, 0, p, errors)
            End If
            ' العمود المجمَّع زمنيًا لا يقبل تنسيقًا ولا تعبيرًا محسوبًا.
            If b.Bucket IsNot Nothing Then
                ' A time-bucketed column may carry neither a format nor an expression. Each
                ' conflict is reported separately, but the column is still added.
                If b.Format IsNot Nothing Then
                    errors.Add("العمود الدلّي الزمني لا يقبل format: " & key)
                End If
                If b.Expression IsNot Nothing Then
                    errors.Add("التجميع الزمني لا يدعم الأعمدة المحسوبة: " & key)
                End If
            End If
            d.Columns.Add(b)
        Next
        ' This runs after the loop, so a definition whose columns were all rejected also reports
        ' that at least one column is required.
        If d.Columns.Count = 0 Then errors.Add("عمود واحد على الأقل مطلوب.")

        Dim mseen As New HashSet(Of String)(StringComparer.Ordinal)
        For Each m In ObjectsOf(json("metrics"))
            If d.Metrics.Count >= MaxMetrics Then
                errors.Add("عدد القياسات يتجاوز الحد (" & MaxMetrics & ").")
                Exit For
            End If
            Dim key = VelratoReportText.TrimTo(m.Value(Of String)("key"), 80)
            ' Metric keys are not pattern-checked the way column keys are; they only need to be
            ' non-blank and unique by ordinal comparison.
            If String.IsNullOrWhiteSpace(key) OrElse Not mseen.Add(key) Then
                errors.Add("قياس مكرر أو فارغ.") : Continue For
            End If
            Dim aggText = VelratoReportText.TrimTo(m.Value(Of String)("aggregate"), MaxMetrics)
            ' A missing or unknown aggregate adds an error, yet the metric is still added with
            ' None, so later checks see every metric that had a valid key.
            Dim agg As SilaReportAggregate = SilaReportAggregate.None
            Select Case aggText
                Case "none" : agg = SilaReportAggregate.None
                Case "sum" : agg = SilaReportAggregate.Sum
                Case "count" : agg = SilaReportAggregate.Count
                Case "distinct" : agg = SilaReportAggregate.Distinct
                Case "min" : agg = SilaReportAggregate.Min
                Case "max" : agg = SilaReportAggregate.Max
                Case "weighted_average" : agg = SilaReportAggregate.WeightedAverage
                Case Nothing
                    errors.Add("aggregate مطلوب للقياس.")
                Case Else
                    errors.Add("تجميع غير معروف: " & aggText)
            End Select
            Dim mb = New SilaReportMetric() With {
                .Key = key,
                .Caption = VelratoReportText.TrimTo(m.Value(Of String)("caption"), 120),
                .Aggregate = agg,
                .WeightKey = VelratoReportText.TrimTo(m.Value(Of String)("weight_key"), 80)
            }
            ' A weighted average without a weight_key is reported, but the metric is kept.
            If agg = SilaReportAggregate.WeightedAverage AndAlso
                String.IsNullOrWhiteSpace(mb.WeightKey) Then errors.Add("المتوسط الموزون يحتاج weight_key.")
            d.Metrics.Add(mb)
        Next

        For Each g In StringsOf(json("group_by"))
            If d.GroupBy.Count >= MaxGroupBy Then
                errors.Add("group_by يتجاوز الحد (" & MaxGroupBy & ").") : Exit For
            End If
            ' A duplicate group field is reported and still appended, so it counts toward
            ' MaxGroupBy.
            If d.GroupBy.Contains(g) Then errors.Add("حقل تجميع مكرر: " & g)
            d.GroupBy.Add(g)
        Next

        For Each s In ObjectsOf(json("sort"))
            If d.Sort.Count >= MaxSort Then
                errors.Add("sort يتجاوز الحد (" & MaxSort & ").") : Exit For
            End If
            ' Any direction other than "desc" becomes "asc", including a missing one. The sort key
            ' is not checked for being blank.
            d.Sort.Add(Tuple.Create(VelratoReportText.TrimTo(s.Value(Of String)("key"),
                80), If(VelratoReportText.TrimTo(s.Value(Of String)("direction"), 4) = "desc",
                "desc", "asc")))
        Next

        For Each f In ObjectsOf(json("filters"))
            If d.Filters.Count >= MaxFilters Then
                errors.Add("عدد مرشحات الصفوف يتجاوز الحد (" & MaxFilters & ").") : Exit For
            End If
            ' A filter is kept only when SilaReportFilter.Parse returns an object; any problems it
            ' finds are added to the shared error list.
            Dim flt = SilaReportFilter.Parse(f, errors)
            If flt IsNot Nothing Then d.Filters.Add(flt)
        Next
        For Each h In ObjectsOf(json("having"))
            If d.Having.Count >= MaxHaving Then
                errors.Add("عدد مرشحات الناتج يتجاوز الحد (" & MaxHaving & ").") : Exit For
            End If
            Dim flt = SilaReportFilter.Parse(h, errors)
            If flt IsNot Nothing Then d.Having.Add(flt)
        Next

        Dim lim = json("limit")
        If lim IsNot Nothing Then
            If lim.Type <> JTokenType.Integer Then
                errors.Add("limit يجب أن يكون رقمًا صحيحًا.")
            Else
                ' Reading the value as a Long before the range check means huge numbers are
                ' reported as out of range instead of overflowing. Once a value passes the 1–5000
                ' check, CInt below cannot overflow.
                Dim lv As Long = lim.Value(Of Long)()
                If lv < MinLimit OrElse lv > MaxLimit Then
                    errors.Add("limit خارج النطاق المسموح (" & MinLimit.ToString(CultureInfo.InvariantCulture) &
                               " إلى " & MaxLimit.ToString(CultureInfo.InvariantCulture) & ").")
                Else
                    d.Limit = CInt(lv)
                End If
            End If
        End If
        ' This check runs after both limit and sort are parsed, since a limit without an explicit
        ' order would leave unclear which rows are kept.
        If d.Limit.HasValue AndAlso d.Sort.Count = 0 Then
            errors.Add("limit يحتاج ترتيبًا صريحًا (sort) يحدد أي الصفوف أولًا.")
        End If

        Dim layout = TryCast(json("layout"), JObject)
        If layout IsNot Nothing Then
            ' Any orientation other than "landscape" becomes "portrait", and any paper other than
            ' "A5" becomes "A4". With no layout object, the property defaults stay in place.
            d.Orientation = If(VelratoReportText.TrimTo(layout.Value(Of String)("orientation"),
                                          10) = "landscape", "landscape", "portrait")
            d.Paper = If(VelratoReportText.TrimTo(layout.Value(Of String)("paper"), 4) =
                "A5", "A5", "A4")
            d.ShowTotals = If(layout.Value(Of Boolean?)("show_totals"), True)
        End If

        Dim chart = TryCast(json("chart"), JObject)
        If chart IsNot Nothing Then
            d.ChartType = VelratoReportText.TrimTo(chart.Value(Of String)("type"), 8)
            d.ChartCategoryKey =
                VelratoReportText.TrimTo(chart.Value(Of String)("category_key"), 80)
            ' Value keys are copied as StringsOf returns them, with no cap on their number and no
            ' check against the columns.
            For Each vk In StringsOf(chart("value_keys"))
                d.ChartValueKeys.Add(vk)
            Next
        End If

        ' The definition is always returned, even when it contains errors, so callers must check
        ' Ok before running the report.
        Return New SilaReportDefinitionResult With {
            .Definition = d,
            .Errors = errors,
            .Ok = (errors.Count = 0)
        }
    End Function
#End Region

#Region "مساعدات داخلية والثوابت"
    ''' <summary>
    ''' Non-array tokens give an empty sequence, and non-object elements are skipped without any
    ''' error. The result is a fully built list, not a lazy query.
    ''' </summary>
    Friend Shared Function ObjectsOf(token As JToken) As IEnumerable(Of JObject)
        If token Is Nothing OrElse token.Type <> JTokenType.Array Then Return Enumerable.Empty(Of JObject)()
        Dim list As New List(Of JObject)
        For Each it In token
            Dim o = TryCast(it, JObject)
            If o IsNot Nothing Then list.Add(o)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Only string elements with a value are kept; numbers, nulls and objects are skipped without
    ''' any error.
    ''' </summary>
    Friend Shared Function StringsOf(token As JToken) As IEnumerable(Of String)
        If token Is Nothing OrElse token.Type <> JTokenType.Array Then Return Enumerable.Empty(Of String)()
        Dim list As New List(Of String)
        For Each it In token
            Dim v = TryCast(it, JValue)
            If v IsNot Nothing AndAlso v.Type = JTokenType.String AndAlso
                v.Value IsNot Nothing Then
                Dim s As String = Convert.ToString(v.Value)
                ' A string longer than 80 characters is cut to its first 80 characters without
                ' trimming. Shorter strings are trimmed of surrounding whitespace instead.
                If s.Length > 80 Then
                    list.Add(s.Substring(0, 80))
                Else
                    list.Add(s.Trim())
                End If
            End If
        Next
        Return list
    End Function

    ' يقرأ تاريخًا بصيغة yyyy-MM-dd من البارامترات.
    Friend Shared Function StrictDate(params As JObject, key As String, errors As List(Of String)) As Date?
        ' A missing params object and a missing key are treated the same way: both return Nothing
        ' without adding an error.
        Dim raw As String = If(params Is Nothing, Nothing,
            params.Value(Of String)(key))
        If raw Is Nothing Then Return Nothing
        Dim d As Date
        ' The exact "yyyy-MM-dd" pattern requires a four-digit year and zero-padded month and day,
        ' so a single-digit month written without a leading zero fails.
        If Not Date.TryParseExact(raw, "yyyy-MM-dd", CultureInfo.InvariantCulture,
            DateTimeStyles.None, d) Then
            errors.Add("بارامتر """ & key & """ ليس تاريخًا صالحًا (yyyy-MM-dd).")
            Return Nothing
        End If
        Return d
    End Function

    ' يقرأ رقمًا صحيحًا غير سالب من البارامترات.
    Friend Shared Function StrictLong(params As JObject, key As String, errors As List(Of String)) As Long?
        ' A missing key returns Nothing with no error, so callers must treat absence as "not
        ' supplied".
        Dim raw As String = If(params Is Nothing, Nothing,
            params.Value(Of String)(key))
        If raw Is Nothing Then Return Nothing
        Dim v As Long
        ' NumberStyles.Integer accepts surrounding whitespace and a leading sign but not group
        ' separators, so "1,000" fails while " -5 " parses.
        If Not Long.TryParse(raw, NumberStyles.Integer, CultureInfo.InvariantCulture, v) Then
            errors.Add("بارامتر """ & key & """ ليس رقمًا صالحًا.")
            Return Nothing
        End If
        ' A negative number adds an error but is still returned, so callers must check the error
        ' list rather than rely on the return value.
        If v < 0L Then errors.Add("بارامتر """ & key & """ يجب أن يكون غير سالب.")
        Return v
    End Function

    ''' <summary>
    ''' Used both as the accepted SourceKind value and as the fixed SourceKey given to analysis
    ''' sources.
    ''' </summary>
    Public Const AnalysisKey As String = "analysis"
#End Region
End Class
