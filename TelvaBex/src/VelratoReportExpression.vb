''' <summary>
''' A single directional report expression with a constant arity that never flattens. Parsing and validation own errors so descriptors remain immutable contract values.
''' </summary>
Public MustInherit Class VelratoReportExpression
    ''' <summary>The maximum permitted expression depth before parsing rejects the tree.</summary>
    Public Const MaxDepth As Integer = 8

    ''' <summary>The maximum AST nodes accepted before execution can become expensive.</summary>
    Public Const MaxNodes As Integer = 32

    ''' <summary>Evaluates the expression for one prepared data row.</summary>
    ''' <param name="row">The report data row whose field values are read.</param>
    ''' <param name="notes">Neutral notes for missing or unstable values.</param>
    ''' <returns>The combined decimal result, or Nothing for a null leaf.</returns>
    Public MustOverride Function Evaluate(row As DataRow, notes As List(Of String)) As Decimal?

    ''' <summary>
    ''' nodeCount is shared by reference across the whole tree, so MaxNodes limits the total
    ''' rather than one branch. Nothing means this node failed and errors were appended.
    ''' </summary>
    Public Shared Function Parse(token As Newtonsoft.Json.Linq.JToken, depth As Integer,
                               ByRef nodeCount As Integer, errors As List(Of String)) _
        As VelratoReportExpression
        ' Counted before any check, so rejected nodes also use up the budget.
        nodeCount += 1
        If nodeCount > MaxNodes Then
            errors.Add("التعبير الحسابي يتجاوز الحد الأقصى للعقد (" & MaxNodes & ").")
            Return Nothing
        End If
        ' Each operator level passes depth + 1 to its operands.
        If depth > MaxDepth Then
            errors.Add("التعبير الحسابي أعمق من المسموح (" & MaxDepth & ").")
            Return Nothing
        End If
        Dim obj = TryCast(token, Newtonsoft.Json.Linq.JObject)
        If obj Is Nothing Then
            errors.Add("عقدة تعبير غير صالحة؛ كائن متوقع.")
            Return Nothing
        End If

        Dim op = obj.Value(Of String)("op")
        Dim field = obj.Value(Of String)("field")
        ' A three-state value keeps JSON null as structural absence instead of a decimal value.
        Dim literal As Decimal? = Nothing
        Dim literalToken = obj("value")
        ' Preserve numeric metric literals as decimals; other value shapes must not enter arithmetic.
        If literalToken IsNot Nothing AndAlso literalToken.Type = Newtonsoft.Json.Linq.JTokenType.Float Then literal = Newtonsoft.Json.Linq.Extensions.Value(Of Decimal)(literalToken)
        If literalToken IsNot Nothing AndAlso literalToken.Type = Newtonsoft.Json.Linq.JTokenType.Integer Then literal = Newtonsoft.Json.Linq.Extensions.Value(Of Decimal)(literalToken)

        ' Exactly one of op, field or numeric value is allowed. Example: {"value":"5"} counts
        ' zero and {"field":"A","value":2} counts two, so both are rejected.
        Dim present = 0
        If op IsNot Nothing Then present += 1
        If field IsNot Nothing Then present += 1
        If literal.HasValue Then present += 1
        If present <> 1 Then
            errors.Add("عقدة تعبير يجب أن تكون بالضبط واحدة: حقل أو قيمة رقمية أو عملية.")
            Return Nothing
        End If

        If field IsNot Nothing Then
            ' Extra properties are reported, but the node is still built, so the error list
            ' decides the outcome.
            If obj.Count <> 1 Then errors.Add("عقدة الحقل لا تقبل خصائص إضافية.")
            If String.IsNullOrWhiteSpace(field) Then
                errors.Add("حقل تعبير فارغ.")
                Return Nothing
            End If
            ' Field names are trimmed and cut to 80 characters.
            Return New SilaReportFieldExpression(VelratoReportText.TrimTo(field, 80))
        End If

        If literal.HasValue Then
            If obj.Count <> 1 Then errors.Add("عقدة القيمة لا تقبل خصائص إضافية.")
            Return New SilaReportLiteralExpression(literal.Value)
        End If

        ' Operator names are case-sensitive, so "Add" is rejected.
        If op <> "add" AndAlso op <> "subtract" AndAlso op <> "multiply" AndAlso op <> "divide" Then
            errors.Add("عملية حسابية غير مسموحة: " & VelratoReportText.TrimTo(op, 20))
            Return Nothing
        End If
        ' With op present, the other two properties must be left and right. Any other names
        ' leave a side missing below.
        If obj.Count <> 3 Then
            errors.Add("عقدة العملية تحتاج بالضبط op و left و right.")
            Return Nothing
        End If
        ' Both sides are parsed before the null test so errors from each side are collected.
        Dim left = ParseSide(obj("left"), depth + 1, nodeCount, errors)
        Dim right = ParseSide(obj("right"), depth + 1, nodeCount, errors)
        If left Is Nothing OrElse right Is Nothing Then Return Nothing
        Return New SilaReportBinaryExpression(op, left, right)
    End Function

    ' String and Boolean operands are rejected before recursion; an operand must be an object
    ' describing a field, a numeric value or a nested operation.
    Private Shared Function ParseSide(token As Newtonsoft.Json.Linq.JToken, depth As Integer, ByRef nodeCount As Integer, errors As List(Of String)) As VelratoReportExpression
        If token Is Nothing Then
            errors.Add("طرف ناقص في التعبير الحسابي.")
            Return Nothing
        End If
        If token.Type = Newtonsoft.Json.Linq.JTokenType.String OrElse token.Type = Newtonsoft.Json.Linq.JTokenType.Boolean Then
            errors.Add("طرف تعبير غير مدعوم؛ يسمح فقط بحقل أو رقم أو تعبير متداخل.")
            Return Nothing
        End If
        ' A bare number or array reaches Parse and fails as a non-object, so numbers must be
        ' wrapped as {"value": n}.
        Return Parse(token, depth, nodeCount, errors)
    End Function

End Class
