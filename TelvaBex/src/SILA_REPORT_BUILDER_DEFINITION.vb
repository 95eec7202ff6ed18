' Validates report definitions for a report studio and works out, for each computed value, whether
' it may be summed and across which currencies or units. ValidateEnvelope checks a raw JSON
' definition for allowed keys, JSON types and enum values. Fields and MetricPolicy combine dataset
' dimensions, measures and computed columns into one field map. ExpressionPolicy walks each
' arithmetic expression tree to derive a ValuePolicy, and AggregateCompatible later applies that
' policy to actual rows. Problems are appended to caller-supplied lists, except that
' AggregateCompatible throws when deriving the policy reports errors.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaReportDefinitionResult
    Public Property Definition As VelratoReportDefinition
    Public Property Errors As List(Of String) = New List(Of String)()
    Public Property Ok As Boolean

    ''' <summary>
    ''' Stores the caller's list object itself in Errors, replacing the default empty list, so later
    ''' additions to either reference show up in both.
    ''' </summary>
    Public Shared Function Fail(d As VelratoReportDefinition, errors As List(Of String)) As SilaReportDefinitionResult
        Return New SilaReportDefinitionResult() With {.Definition = d, .Errors = errors, .Ok = False}
    End Function
End Class

Public NotInheritable Class SilaReportFieldMetadata
    Public Property Key As String
    Public Property Caption As String
    Public Property Type As String
    Public Property Aggregates As List(Of String) = New List(Of String)()
    Public Property Unit As String
    Public Property Currency As String
    Public Property Sensitive As Boolean
End Class

Public NotInheritable Class SilaReportDatasetMetadata
    Public Property DatasetId As String
    Public Property Title As String
    Public Property Description As String
    Public Property Grain As String
    Public Property SchemaVersion As Integer = 1
    Public Property Dimensions As List(Of SilaReportFieldMetadata) = New List(Of SilaReportFieldMetadata)()
    Public Property Measures As List(Of SilaReportFieldMetadata) = New List(Of SilaReportFieldMetadata)()
    Public Property Params As List(Of SilaReportFieldMetadata) = New List(Of SilaReportFieldMetadata)()
    Public Property DateParamKeys As HashSet(Of String) = New HashSet(Of String)(StringComparer.Ordinal)
    Public Property Implemented As Boolean = True
    Public Property Notes As List(Of String) = New List(Of String)()
End Class

Public NotInheritable Class SilaReportProviderResult
    Public Property State As SilaReportProviderState
    Public Property Table As DataTable
    Public Property Message As String
    Public Property Complete As Boolean = True

    ''' <summary>
    ''' Always sets Complete to False, while a result built any other way starts with Complete True;
    ''' Table is left unset.
    ''' </summary>
    Public Shared Function Failed(state As SilaReportProviderState, message As String) As SilaReportProviderResult
        Return New SilaReportProviderResult() With {.State = state, .Message = message, .Complete = False}
    End Function
End Class

Friend MustInherit Class SilaReportDatasetProvider
    Public MustOverride ReadOnly Property Id As String
    Public MustOverride ReadOnly Property ReportFlag As String
    Public MustOverride Function Describe(ctx As VelratoReportStudioContext) As SilaReportDatasetMetadata
    Public MustOverride Function Load(ctx As VelratoReportStudioContext, definition As VelratoReportDefinition, resolvedPeriod As KeyValuePair(Of Date, Date), token As System.Threading.CancellationToken, errors As List(Of String)) As SilaReportProviderResult

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Defaults to False, so a provider supports years only if it overrides this property.
    ''' </summary>
    Friend Overridable ReadOnly Property SupportsYears As Boolean
        Get
            Return False
        End Get
    End Property
End Class

Friend NotInheritable Class SilaReportStudioPolicy

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Dimensions go in first and measures second, so a measure whose key matches a dimension
    ''' replaces it. Computed columns are processed in definition order and checked against
    ''' everything already in the map. A later computed column can therefore reference an earlier
    ''' one, and a second computed column with the same key is reported as replacing a field.
    ''' </summary>
    Friend Shared Function Fields(definition As VelratoReportDefinition, metadata As SilaReportDatasetMetadata, errors As List(Of String)) As Dictionary(Of String, SilaReportFieldMetadata)
        Dim result As New Dictionary(Of String, SilaReportFieldMetadata)(StringComparer.Ordinal)
        For Each field As SilaReportFieldMetadata In metadata.Dimensions.Concat(metadata.Measures)
            result(field.Key) = field
        Next
        For Each column As SilaReportColumn In definition.Columns.Where(Function(c) c.Expression IsNot Nothing)
            If result.ContainsKey(column.Key) Then
                errors.Add("العمود المحسوب لا يستبدل حقل المصدر: " & column.Key)
            Else
                Dim policy As ValuePolicy = ExpressionPolicy(column.Expression, result, errors)
                ' Every computed column is typed "number"; sum is offered only when the expression
                ' is additive, and the other aggregates are always allowed.
                Dim aggregates As New List(Of String) From {"count", "distinct", "min", "max", "weighted_average"}
                If policy.Additive Then aggregates.Add("sum")
                result(column.Key) = New SilaReportFieldMetadata() With {.Key = column.Key, .Caption = column.Caption, .Type = "number", .Aggregates = aggregates, .Currency = policy.Currency, .Unit = policy.Unit}
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Recursive: literals are additive and carry no currency or unit. Field references must be
    ''' known "number" fields. Binary nodes combine their children's policies according to the
    ''' operator. Any failing branch adds an error and contributes an empty, non-additive policy, so
    ''' the walk continues and collects every problem.
    ''' </summary>
    Friend Shared Function ExpressionPolicy(expression As VelratoReportExpression, fields As Dictionary(Of String, SilaReportFieldMetadata), errors As List(Of String)) As ValuePolicy
        If TypeOf expression Is SilaReportLiteralExpression Then
            Return New ValuePolicy() With {.Additive = True}
        End If

        Dim fieldExpression As SilaReportFieldExpression = TryCast(expression, SilaReportFieldExpression)
        If fieldExpression IsNot Nothing Then
            Dim field As SilaReportFieldMetadata = Nothing
            If Not fields.TryGetValue(fieldExpression.Field, field) OrElse field.Type <> "number" Then
                errors.Add("حقل حسابي غير رقمي أو غير مصرح: " & fieldExpression.Field)
                Return New ValuePolicy()
            End If
            Return FieldPolicy(field)
        End If

        Dim binary As SilaReportBinaryExpression = TryCast(expression, SilaReportBinaryExpression)
        If binary Is Nothing Then
            errors.Add("تعبير حسابي غير صالح.")
            Return New ValuePolicy()
        End If

        Dim leftPolicy As ValuePolicy = ExpressionPolicy(binary.Left, fields, errors)
        Dim rightPolicy As ValuePolicy = ExpressionPolicy(binary.Right, fields, errors)
        Dim result As New ValuePolicy()
        ' Required keys from both operands are kept whatever the operator, so a document-currency
        ' field anywhere in the tree still demands currency_id.
        result.RequiredKeys.UnionWith(leftPolicy.RequiredKeys)
        result.RequiredKeys.UnionWith(rightPolicy.RequiredKeys)
        Dim leftLiteral As Boolean = TypeOf binary.Left Is SilaReportLiteralExpression
        Dim rightLiteral As Boolean = TypeOf binary.Right Is SilaReportLiteralExpression

        Select Case binary.Op
            ' A currency or unit mismatch is an error only when both sides are non-literal. For
            ' example, price (currency "document") + 5 takes price's currency and stays additive,
            ' because a literal is additive.
            Case "add", "subtract"
                If Not leftLiteral AndAlso Not rightLiteral Then
                    If leftPolicy.Currency <> rightPolicy.Currency OrElse leftPolicy.Unit <> rightPolicy.Unit Then
                        errors.Add("لا يمكن جمع أو طرح حقول بعملات أو وحدات مختلفة دون تحويل معلن.")
                    End If
                End If
                Dim source As ValuePolicy = If(leftLiteral, rightPolicy, leftPolicy)
                result.Currency = source.Currency
                result.Unit = source.Unit
                result.Additive = leftPolicy.Additive AndAlso rightPolicy.Additive
            ' Scaling by a literal keeps the other side's policy unchanged. Multiplying two fields
            ' takes the first non-empty currency and unit and leaves the result non-additive. For
            ' example, qty (unit "base") * price (currency "document") gives currency "document",
            ' unit "base" and no sum.
            Case "multiply"
                If leftLiteral OrElse rightLiteral Then
                    Dim source As ValuePolicy = If(leftLiteral, rightPolicy, leftPolicy)
                    result.Currency = source.Currency
                    result.Unit = source.Unit
                    result.Additive = source.Additive
                    result.RatioWeight = source.RatioWeight
                Else
                    result.Currency = If(leftPolicy.Currency <> "", leftPolicy.Currency, rightPolicy.Currency)
                    result.Unit = If(leftPolicy.Unit <> "", leftPolicy.Unit, rightPolicy.Unit)
                End If
            ' Dividing by a literal keeps the left policy. Otherwise the result is non-additive.
            ' RatioWeight names the denominator field when that field is a plain reference and
            ' both sides are additive: total / qty gives RatioWeight "qty". Matching currencies or
            ' units cancel out and are left as "".
            Case "divide"
                If rightLiteral Then
                    result.Currency = leftPolicy.Currency
                    result.Unit = leftPolicy.Unit
                    result.Additive = leftPolicy.Additive
                    result.RatioWeight = leftPolicy.RatioWeight
                Else
                    Dim rightField As SilaReportFieldExpression = TryCast(binary.Right, SilaReportFieldExpression)
                    If rightField IsNot Nothing AndAlso leftPolicy.Additive AndAlso rightPolicy.Additive Then
                        result.RatioWeight = rightField.Field
                    End If
                    If leftPolicy.Currency <> rightPolicy.Currency Then
                        result.Currency = leftPolicy.Currency
                    End If
                    If leftPolicy.Unit <> rightPolicy.Unit Then
                        result.Unit = leftPolicy.Unit
                    End If
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Additivity comes from whether the field's declared aggregates include "sum", and a null
    ''' currency or unit becomes "". A "document" currency makes currency_id a required grouping
    ''' key. A "base" or "declared" unit requires item_id, and "declared" also requires unit_id.
    ''' </summary>
    Private Shared Function FieldPolicy(field As SilaReportFieldMetadata) As ValuePolicy
        Dim policy As New ValuePolicy() With {.Additive = field.Aggregates.Contains("sum"), .Currency = If(field.Currency, ""), .Unit = If(field.Unit, "")}
        If policy.Currency = "document" Then
            policy.RequiredKeys.Add("currency_id")
        End If
        If policy.Unit = "base" OrElse policy.Unit = "declared" Then
            policy.RequiredKeys.Add("item_id")
        End If
        If policy.Unit = "declared" Then
            policy.RequiredKeys.Add("unit_id")
        End If
        Return policy
    End Function

    ''' <summary>
    ''' Rebuilds the field map on every call, so errors from Fields are added to the same list. A
    ''' computed column with the metric's key is resolved through its expression; otherwise the key
    ''' must be a dataset dimension, dataset measure or computed field.
    ''' </summary>
    Friend Shared Function MetricPolicy(metric As SilaReportMetric, definition As VelratoReportDefinition, metadata As SilaReportDatasetMetadata, errors As List(Of String)) As ValuePolicy
        Dim fieldMap As Dictionary(Of String, SilaReportFieldMetadata) = Fields(definition, metadata, errors)
        Dim column As SilaReportColumn = definition.Columns.FirstOrDefault(Function(c) c.Key = metric.Key AndAlso c.Expression IsNot Nothing)
        If column IsNot Nothing Then
            Return ExpressionPolicy(column.Expression, fieldMap, errors)
        End If
        Dim field As SilaReportFieldMetadata = Nothing
        If Not fieldMap.TryGetValue(metric.Key, field) Then
            errors.Add("قياس غير معروف: " & metric.Key)
            Return New ValuePolicy()
        End If
        Return FieldPolicy(field)
    End Function

    ''' <summary>
    ''' Count and distinct need no policy and always pass. For other aggregates, every required key
    ''' must be present and non-null in every row, and must hold a single value across all rows.
    ''' Values are compared as invariant-culture strings. For example, currency_id values 1, 1, 2
    ''' fail at the third row with a note. Empty rows pass, and the rows are enumerated once per
    ''' required key.
    ''' </summary>
    Friend Shared Function AggregateCompatible(metric As SilaReportMetric, definition As VelratoReportDefinition, metadata As SilaReportDatasetMetadata, rows As IEnumerable(Of DataRow), notes As List(Of String)) As Boolean
        If metric.Aggregate = SilaReportAggregate.Count OrElse metric.Aggregate = SilaReportAggregate.Distinct Then
            Return True
        End If
        Dim policyErrors As New List(Of String)()
        Dim policy As ValuePolicy = MetricPolicy(metric, definition, metadata, policyErrors)
        ' Policy errors at this stage are joined with " | " into one exception message instead of
        ' being returned.
        If policyErrors.Count > 0 Then
            Throw New InvalidOperationException(String.Join(" | ", policyErrors))
        End If
        For Each key As String In policy.RequiredKeys
            Dim values As New HashSet(Of String)(StringComparer.Ordinal)
            For Each row As DataRow In rows
                If Not row.Table.Columns.Contains(key) OrElse row.IsNull(key) Then
                    notes.Add("تعذر تجميع " & metric.Key & ": بُعد العملة أو الوحدة ناقص (" & key & ").")
                    Return False
                End If
                values.Add(Convert.ToString(row(key), CultureInfo.InvariantCulture))
                If values.Count > 1 Then
                    notes.Add("لم يُجمع " & metric.Key & " بين عملات أو وحدات مختلفة؛ اعرض كل " & key & " منفصلًا.")
                    Return False
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' A null definition adds one error and stops. Otherwise every check below runs even after
    ''' earlier failures, so a single call reports all problems.
    ''' </summary>
    Friend Shared Sub ValidateEnvelope(json As JObject, errors As List(Of String))
        If json Is Nothing Then
            errors.Add("تعريف التقرير مطلوب.")
            Return
        End If
        ' The size limit is measured on the compact serialization in characters and only adds an
        ' error; checking continues.
        If json.ToString(Newtonsoft.Json.Formatting.None).Length > 64000 Then
            errors.Add("تعريف التقرير أكبر من المسموح.")
        End If
        ObjectKeys(json, New String() {"v", "title", "source", "columns", "metrics", "group_by", "sort", "filters", "having", "limit", "layout", "chart", "narrative"}, errors)
        ' Only a JSON integer token passes; a value such as 10.0 or "10" is rejected.
        If json("limit") IsNot Nothing AndAlso json("limit").Type <> JTokenType.Integer Then
            errors.Add("limit يجب أن يكون رقمًا صحيحًا.")
        End If

        For Each name As String In New String() {"source", "layout", "chart"}
            If json(name) IsNot Nothing AndAlso Not TypeOf json(name) Is JObject Then
                errors.Add(name & " يجب أن يكون كائنًا.")
            End If
        Next

        ' group_by entries must be bare strings, while entries in the other lists must be objects;
        ' a non-array value adds a single error for the whole key.
        For Each name As String In New String() {"columns", "metrics", "sort", "group_by", "filters", "having"}
            Dim token As JToken = json(name)
            If token IsNot Nothing Then
                Dim items As JArray = TryCast(token, JArray)
                If items Is Nothing Then
                    errors.Add(name & " يجب أن يكون قائمة.")
                Else
                    For Each item As JToken In items
                        If name = "group_by" Then
                            If item.Type <> JTokenType.String Then
                                errors.Add("group_by يقبل أسماء حقول فقط.")
                            End If
                        ElseIf Not TypeOf item Is JObject Then
                            errors.Add(name & " يحتوي عنصرًا غير صالح.")
                        End If
                    Next
                End If
            End If
        Next

        Dim source As JObject = TryCast(json("source"), JObject)
        If source IsNot Nothing Then
            Dim kind As String = source.Value(Of String)("kind")
            ' Kind is compared ordinally. "query" and "analysis" may carry sql and purpose but not
            ' years, and any other kind, including a missing one, gets the reverse.
            Dim allowed As String() = If(String.Equals(kind, "query", StringComparison.Ordinal) OrElse String.Equals(kind, "analysis", StringComparison.Ordinal),
                New String() {"kind", "dataset_id", "report_key", "sql", "purpose", "params", "period", "relationships"},
                New String() {"kind", "dataset_id", "report_key", "params", "period", "relationships", "years"})
            ObjectKeys(source, allowed, errors)
            If source("params") IsNot Nothing AndAlso Not TypeOf source("params") Is JObject Then
                errors.Add("params يجب أن يكون كائنًا؛ لا تُهمل مرشحات غير صالحة.")
            End If
        End If

        Dim layout As JObject = TryCast(json("layout"), JObject)
        If layout IsNot Nothing Then
            ObjectKeys(layout, New String() {"orientation", "paper", "show_totals"}, errors)
            EnumValue(layout, "orientation", New String() {"portrait", "landscape"}, errors)
            EnumValue(layout, "paper", New String() {"A4", "A5"}, errors)
            If layout("show_totals") IsNot Nothing AndAlso layout("show_totals").Type <> JTokenType.Boolean Then
                errors.Add("show_totals يجب أن يكون منطقيًا.")
            End If
        End If

        ' Sort, column, metric and filter items get per-item key checks beyond the structural
        ' checks above.
        For Each sortItem As JObject In VelratoReportDefinition.ObjectsOf(json("sort"))
            ObjectKeys(sortItem, New String() {"key", "direction"}, errors)
            EnumValue(sortItem, "direction", New String() {"asc", "desc"}, errors)
        Next

        For Each column As JObject In VelratoReportDefinition.ObjectsOf(json("columns"))
            ObjectKeys(column, New String() {"key", "caption", "visible", "format", "expression", "bucket"}, errors)
            If column("visible") IsNot Nothing AndAlso column("visible").Type <> JTokenType.Boolean Then
                errors.Add("visible يجب أن يكون منطقيًا.")
            End If
            ' Bucket is optional, but when present it must be one of the listed calendar
            ' granularities.
            EnumValue(column, "bucket", New String() {"day", "week", "month", "quarter", "year"}, errors)
        Next

        For Each metric As JObject In VelratoReportDefinition.ObjectsOf(json("metrics"))
            ObjectKeys(metric, New String() {"key", "caption", "aggregate", "weight_key"}, errors)
        Next

        ' Filters and having clauses are held to the same set of allowed keys.
        For Each filter As JObject In VelratoReportDefinition.ObjectsOf(json("filters")).Concat(VelratoReportDefinition.ObjectsOf(json("having")))
            ObjectKeys(filter, New String() {"key", "op", "value", "value2", "values"}, errors)
        Next
    End Sub

    ''' <summary>
    ''' Names are matched ordinally, so "Title" is rejected even though "title" is allowed. Each
    ''' unknown property adds its own error.
    ''' </summary>
    Private Shared Sub ObjectKeys(obj As JObject, allowed As String(), errors As List(Of String))
        For Each prop As JProperty In obj.Properties()
            If Not allowed.Contains(prop.Name, StringComparer.Ordinal) Then
                errors.Add("خاصية غير مدعومة: " & prop.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A missing property passes. A present one must be a JSON string that is one of the allowed
    ''' values, case-sensitive, so "a4" fails where "A4" passes.
    ''' </summary>
    Private Shared Sub EnumValue(obj As JObject, name As String, allowed As String(), errors As List(Of String))
        Dim token As JToken = obj(name)
        If token IsNot Nothing Then
            If token.Type <> JTokenType.String OrElse Not allowed.Contains(token.Value(Of String)(), StringComparer.Ordinal) Then
                errors.Add("قيمة غير صالحة: " & name)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A freshly constructed instance (non-additive, empty currency, unit and ratio weight, no
    ''' required keys) is the policy returned for unknown or invalid inputs. RequiredKeys uses
    ''' ordinal comparison to match the DataTable column names checked in AggregateCompatible.
    ''' </summary>
    Friend NotInheritable Class ValuePolicy
        Public Additive As Boolean
        Public Currency As String = ""
        Public Unit As String = ""
        Public RatioWeight As String = ""
        Public RequiredKeys As New HashSet(Of String)(StringComparer.Ordinal)
    End Class

End Class
