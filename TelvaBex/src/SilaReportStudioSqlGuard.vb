' Tokenizes a studio query and either refuses it with a message or returns a verdict describing
' what will run. Check drives the flow in stages. It trims trailing semicolons and tokenizes the
' text. A first pass refuses forbidden words and collects the query's own CTE names and aliases. A
' second pass uses ReadSource to record each table source. A third pass checks every remaining
' word. ReadResultColumns, Describe and SourceColumn then describe the output columns. The stages
' share the sources map (name to Pack, or Nothing for a CTE or derived table), the used list of
' packs read and the skip set of token indices already accounted for. ReadResultColumns relies on
' AutoTotals and SinglePackPartition being set before it runs.
Imports System.Text

''' <summary>
''' Checks a studio query before it runs: one read-only SELECT (optionally opening with its own WITH)
''' that reads only the data packs of the user's catalogue and only the columns each pack allows.
''' Comments, a second statement, variables other than the run's dates, objects outside the packs
''' (schema-qualified names included), SELECT * and any function outside a fixed list are refused.
''' The verdict names the packs to build and describes the result columns.
''' </summary>
Public NotInheritable Class SilaReportStudioSqlGuard

    ''' <summary>
    ''' Describe makes a plain or summed column Additive only for BaseAmount, BaseQuantity and
    ''' Count; any kind other than None still makes the column a Number.
    ''' </summary>
    Public Enum MeasureKind
        None
        BaseAmount
        DocumentAmount
        BaseQuantity
        UnitQuantity
        Price
        Count
    End Enum

    ''' <summary>
    ''' Describe copies the role of the pack column a result column reads from, including through
    ''' SUM, AVG, MIN or MAX.
    ''' </summary>
    Public Enum ColumnRole
        None
        DateValue
        Currency
        Unit
    End Enum

    ''' <summary>Whether a result column is known to be a number.</summary>
    Public Enum ColumnKind
        Unknown
        Number
    End Enum

    ''' <summary>
    ''' A column as the guard sees it; names are matched case-insensitively by FindColumn.
    ''' </summary>
    Public NotInheritable Class PackColumn
        Public Property Name As String
        Public Property Kind As MeasureKind
        Public Property Role As ColumnRole
    End Class

    ''' <summary>
    ''' IsDimension packs are left out when fact packs are counted for AutoTotals.
    ''' </summary>
    Public NotInheritable Class Pack
        Public Property Name As String
        Public Property IsDimension As Boolean
        Public Property KeyColumn As String
        Public Property Columns As New List(Of PackColumn)
    End Class

    Public NotInheritable Class ResultColumn
        Public Property Name As String
        Public Property Kind As ColumnKind
        Public Property Role As ColumnRole
        ''' <summary>A sum down this column means something (amounts in the base currency, base
        ''' quantities, counts) and the query reads a single fact pack.</summary>
        Public Property Additive As Boolean
    End Class

    ''' <summary>A result column that is the plain SUM of one pack measure.</summary>
    Public NotInheritable Class PlainSum
        Public Property ResultColumn As String
        Public Property PackName As String
        Public Property Measure As String
    End Class

    ''' <summary>
    ''' Refuse sets only Ok and Message, so fields filled before a late refusal (Sql, Packs, some
    ''' Columns) can remain; Ok is what tells the two outcomes apart.
    ''' </summary>
    Public NotInheritable Class Verdict
        Public Property Ok As Boolean
        Public Property Message As String = ""
        ''' <summary>The query as it is to run, without a trailing semicolon.</summary>
        Public Property Sql As String = ""
        Public Property Packs As New List(Of String)
        Public Property Columns As New List(Of ResultColumn)
        ''' <summary>False when the query joins more than one fact pack, so totals may count rows twice.</summary>
        Public Property AutoTotals As Boolean
        ''' <summary>The query reads one pack whole (no filter, limit, distinct, set operation,
        ''' subquery or join), so its rows split that pack's rows and their sums add up to the pack's totals.</summary>
        Public Property SinglePackPartition As Boolean
        Public Property PlainSums As New List(Of PlainSum)
    End Class

    ''' <summary>
    ''' Word covers bare words as well as bracketed and double-quoted names, with their delimiters
    ''' removed.
    ''' </summary>
    Private Enum TokenType
        Word
        Text
        Number
        Symbol
        Variable
    End Enum

    ''' <summary>
    ''' Depth is the parenthesis nesting level; a "(" and its matching ")" both carry the outer
    ''' level. In "SUM(x)", SUM and both parentheses are at 0 and x is at 1.
    ''' </summary>
    Private NotInheritable Class Token
        Public Type As TokenType
        Public Value As String
        Public Depth As Integer
    End Class

    ''' <summary>
    ''' Measured after surrounding whitespace and trailing semicolons are removed.
    ''' </summary>
    Private Const MaxLength As Integer = 20000
    Private Shared ReadOnly Variables As New HashSet(Of String)({"@date_from", "@date_to", "@fy_start", "@today"}, StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Any Word token in this set refuses the query wherever it stands, including a bracketed
    ''' [DELETE], because brackets also yield a Word.
    ''' </summary>
    Private Shared ReadOnly Forbidden As New HashSet(Of String)(
        ("INSERT UPDATE DELETE MERGE DROP ALTER CREATE TRUNCATE EXEC EXECUTE GRANT REVOKE DENY INTO OPENROWSET OPENQUERY " &
         "OPENDATASOURCE OPENXML BULK WAITFOR SHUTDOWN DBCC BACKUP RESTORE USE SET DECLARE KILL RECONFIGURE GO PRINT " &
         "RAISERROR THROW BEGIN COMMIT ROLLBACK SAVE TRANSACTION READTEXT WRITETEXT UPDATETEXT").Split(" "c), StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Words here are never checked as columns, and a keyword is never taken as a CTE name or a
    ''' source alias.
    ''' </summary>
    Private Shared ReadOnly Keywords As New HashSet(Of String)(
        ("SELECT DISTINCT TOP PERCENT WITH TIES AS FROM WHERE GROUP BY HAVING ORDER ASC DESC JOIN INNER LEFT RIGHT FULL OUTER " &
         "CROSS APPLY ON AND OR NOT IN IS NULL LIKE BETWEEN EXISTS CASE WHEN THEN ELSE END UNION ALL EXCEPT INTERSECT OVER " &
         "PARTITION ROWS RANGE UNBOUNDED PRECEDING FOLLOWING CURRENT ROW OFFSET FETCH NEXT ONLY FIRST LAST ESCAPE ANY SOME " &
         "INT BIGINT SMALLINT TINYINT BIT DECIMAL NUMERIC MONEY FLOAT REAL DATE DATETIME DATETIME2 TIME NVARCHAR VARCHAR NCHAR CHAR MAX " &
         "YEAR QUARTER MONTH DAYOFYEAR DAY WEEK WEEKDAY HOUR MINUTE SECOND MILLISECOND ISO_WEEK YY YYYY QQ Q MM M DY Y DD D WK WW DW W HH MI N SS S MS").Split(" "c),
        StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Names allowed directly before "("; some also appear in Keywords, and either list admits the
    ''' call.
    ''' </summary>
    Private Shared ReadOnly Functions As New HashSet(Of String)(
        ("SUM COUNT COUNT_BIG AVG MIN MAX ISNULL COALESCE NULLIF CAST CONVERT TRY_CAST TRY_CONVERT ROUND ABS FLOOR CEILING SIGN " &
         "POWER SQRT DATEADD DATEDIFF DATEPART DATENAME YEAR MONTH DAY EOMONTH DATEFROMPARTS GETDATE LEN LEFT RIGHT SUBSTRING " &
         "UPPER LOWER LTRIM RTRIM TRIM REPLACE CONCAT CHARINDEX FORMAT IIF ROW_NUMBER RANK DENSE_RANK NTILE LAG LEAD STRING_AGG " &
         "STDEV VAR DECIMAL NUMERIC NVARCHAR VARCHAR NCHAR CHAR DATETIME2 TIME").Split(" "c), StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Any one of these words anywhere in the query clears SinglePackPartition.
    ''' </summary>
    Private Shared ReadOnly PartitionBreakers As New HashSet(Of String)(
        "WHERE HAVING TOP DISTINCT OFFSET JOIN APPLY UNION EXCEPT INTERSECT".Split(" "c), StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly SourceStarts As New HashSet(Of String)({"FROM", "JOIN", "APPLY"}, StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' A word from this set at or above the source list's depth closes the list, so later commas
    ''' are no longer read as new sources.
    ''' </summary>
    Private Shared ReadOnly SourceEnds As New HashSet(Of String)({"WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "ON", "OPTION"}, StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a verdict in every case; a null sql is treated as empty and a null pack list as an
    ''' empty catalogue.
    ''' </summary>
    Public Shared Function Check(sql As String, packs As IEnumerable(Of Pack)) As Verdict
        Dim verdict As New Verdict()
        Dim text = If(sql, "").Trim()
        ' Only trailing semicolons are removed; one left inside the text is refused by Tokenize as
        ' a second statement.
        Do While text.EndsWith(";", StringComparison.Ordinal)
            text = text.Substring(0, text.Length - 1).TrimEnd()
        Loop
        If text = "" Then Return Refuse(verdict, "الاستعلام فارغ.")
        If text.Length > MaxLength Then Return Refuse(verdict, "الاستعلام أطول من المسموح.")
        Dim problem As String = Nothing
        Dim tokens = Tokenize(text, problem)
        If problem IsNot Nothing Then Return Refuse(verdict, problem)
        ' tokens(0) exists here, because the text is non-empty and every non-space character
        ' either yields a token or sets a problem.
        If Not IsWord(tokens(0), "SELECT") AndAlso Not IsWord(tokens(0), "WITH") Then Return Refuse(verdict, "يقبل الحارس استعلام SELECT واحدًا فقط.")

        ' Null packs are dropped, and of two packs with the same name (ignoring case) only the
        ' first is kept.
        Dim catalogue = (If(packs, Enumerable.Empty(Of Pack)())).Where(Function(p) p IsNot Nothing).
            GroupBy(Function(p) p.Name, StringComparer.OrdinalIgnoreCase).ToDictionary(Function(g) g.Key, Function(g) g.First(), StringComparer.OrdinalIgnoreCase)
        ' First pass: the names the query defines itself (its CTEs, their column lists and every AS alias).
        Dim ctes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim aliases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To tokens.Count - 1
            Dim t = tokens(i)
            If t.Type <> TokenType.Word Then Continue For
            If Forbidden.Contains(t.Value) Then Return Refuse(verdict, "الكلمة " & t.Value & " غير مسموحة؛ الاستعلام للقراءة فقط.")
            ' Collects every "AS name" so that output names and source aliases are later accepted
            ' as words.
            If IsWord(t, "AS") AndAlso i + 1 < tokens.Count AndAlso tokens(i + 1).Type = TokenType.Word Then aliases.Add(tokens(i + 1).Value)
            ' Detects "name AS (" as a CTE. A CTE may not reuse a pack name, which stops a
            ' query-defined block from standing in for a pack.
            If i + 2 < tokens.Count AndAlso Not Keywords.Contains(t.Value) AndAlso IsWord(tokens(i + 1), "AS") AndAlso IsSymbol(tokens(i + 2), "(") Then
                If catalogue.ContainsKey(t.Value) Then Return Refuse(verdict, "لا تسمّ جزءًا من الاستعلام باسم حزمة: " & t.Value & ".")
                ctes.Add(t.Value)
            End If
            ' A CTE's column list: name (a, b) AS (
            If i + 1 < tokens.Count AndAlso Not Keywords.Contains(t.Value) AndAlso IsSymbol(tokens(i + 1), "(") Then
                Dim close = Closing(tokens, i + 1)
                If close > 0 AndAlso close + 2 < tokens.Count AndAlso IsWord(tokens(close + 1), "AS") AndAlso IsSymbol(tokens(close + 2), "(") Then
                    ctes.Add(t.Value)
                    For j = i + 2 To close - 1
                        If tokens(j).Type = TokenType.Word Then aliases.Add(tokens(j).Value)
                    Next
                End If
            End If
        Next

        ' Second pass: table sources, then every name the query reads.
        Dim sources As New Dictionary(Of String, Pack)(StringComparer.OrdinalIgnoreCase)
        Dim used As New List(Of Pack)
        Dim inSources = False
        Dim sourceDepth = 0
        Dim skip As New HashSet(Of Integer)
        ' For "FROM sales s, items i" this pass reads sales at FROM and items at the comma of the
        ' same depth, recording sales, s, items and i in sources.
        For i = 0 To tokens.Count - 1
            Dim t = tokens(i)
            If t.Type = TokenType.Word AndAlso SourceStarts.Contains(t.Value) Then
                inSources = True : sourceDepth = t.Depth
                If i + 1 >= tokens.Count Then Return Refuse(verdict, "الاستعلام ناقص.")
                Dim problemSource = ReadSource(tokens, i + 1, catalogue, ctes, sources, used, skip)
                If problemSource IsNot Nothing Then Return Refuse(verdict, problemSource)
            ElseIf inSources AndAlso t.Depth = sourceDepth AndAlso IsSymbol(t, ",") Then
                Dim problemSource = ReadSource(tokens, i + 1, catalogue, ctes, sources, used, skip)
                If problemSource IsNot Nothing Then Return Refuse(verdict, problemSource)
            ElseIf t.Type = TokenType.Word AndAlso SourceEnds.Contains(t.Value) AndAlso t.Depth <= sourceDepth Then
                inSources = False
            ElseIf IsSymbol(t, ")") AndAlso t.Depth < sourceDepth Then
                inSources = False
            End If
        Next
        ' A query that reads only CTEs or derived tables, and no pack directly, is refused.
        If used.Count = 0 Then Return Refuse(verdict, "يجب أن يقرأ الاستعلام حزمة بيانات واحدة على الأقل من القاموس.")

        For i = 0 To tokens.Count - 1
            Dim t = tokens(i)
            ' COUNT(*) passes because its "*" follows "(", while "SELECT *", ", *", "s.*" and
            ' "DISTINCT *" are refused.
            If IsSymbol(t, "*") AndAlso i > 0 AndAlso (IsWord(tokens(i - 1), "SELECT") OrElse IsSymbol(tokens(i - 1), ",") OrElse IsSymbol(tokens(i - 1), ".") OrElse IsWord(tokens(i - 1), "DISTINCT")) Then
                Return Refuse(verdict, "اذكر الأعمدة بأسمائها بدل *.")
            End If
            ' Skipped indices are source names, source aliases and columns already checked after
            ' an owner.
            If t.Type <> TokenType.Word OrElse skip.Contains(i) Then Continue For
            If i > 0 AndAlso IsWord(tokens(i - 1), "AS") Then Continue For
            ' In owner.column the owner must be a recorded source or a collected alias. A
            ' three-part name is refused. A CTE owner maps to Nothing, so any column name is
            ' accepted under it.
            If i + 1 < tokens.Count AndAlso IsSymbol(tokens(i + 1), ".") Then
                ' owner.column: the owner must be a source of this query and the column one it allows.
                If i + 2 >= tokens.Count OrElse tokens(i + 2).Type <> TokenType.Word OrElse
                   (i + 3 < tokens.Count AndAlso IsSymbol(tokens(i + 3), ".")) Then Return Refuse(verdict, "الاسم " & t.Value & " غير مسموح؛ اقرأ من حزم البيانات فقط.")
                Dim owner As Pack = Nothing
                If sources.TryGetValue(t.Value, owner) Then
                    If owner IsNot Nothing AndAlso FindColumn(owner, tokens(i + 2).Value) Is Nothing Then
                        Return Refuse(verdict, "العمود " & t.Value & "." & tokens(i + 2).Value & " غير متاح.")
                    End If
                ElseIf Not aliases.Contains(t.Value) Then
                    Return Refuse(verdict, "الاسم " & t.Value & " غير مسموح؛ اقرأ من حزم البيانات فقط.")
                End If
                skip.Add(i + 2)
                Continue For
            End If
            ' A word before "(" is a call or a CTE column list; CTE names are allowed so that "c
            ' (a, b) AS (" passes.
            If i + 1 < tokens.Count AndAlso IsSymbol(tokens(i + 1), "(") Then
                If Keywords.Contains(t.Value) OrElse Functions.Contains(t.Value) OrElse ctes.Contains(t.Value) Then Continue For
                Return Refuse(verdict, "الدالة " & t.Value & " غير مسموحة.")
            End If
            If Keywords.Contains(t.Value) OrElse aliases.Contains(t.Value) OrElse ctes.Contains(t.Value) OrElse sources.ContainsKey(t.Value) Then Continue For
            ' A bare word is accepted when any pack read by the query has a column of that name.
            If used.Any(Function(p) FindColumn(p, t.Value) IsNot Nothing) Then Continue For
            Return Refuse(verdict, "العمود " & t.Value & " غير متاح في الحزم المقروءة (أو أعطِ العمود الناتج اسمًا بـ AS).")
        Next

        verdict.Sql = text
        verdict.Packs.AddRange(used.Select(Function(p) p.Name).Distinct(StringComparer.OrdinalIgnoreCase))
        ' True when at most one distinct fact pack is read; a query over dimension packs only also
        ' gets true.
        verdict.AutoTotals = used.Where(Function(p) Not p.IsDimension).Select(Function(p) p.Name).Distinct(StringComparer.OrdinalIgnoreCase).Count() <= 1
        ' All of these must hold: a single pack use, every source (aliases included) pointing to
        ' that pack, one SELECT in the whole text, and no breaker word.
        verdict.SinglePackPartition = used.Count = 1 AndAlso sources.Values.All(Function(p) p Is used(0)) AndAlso
            tokens.Where(Function(t) IsWord(t, "SELECT")).Count() = 1 AndAlso
            Not tokens.Any(Function(t) t.Type = TokenType.Word AndAlso PartitionBreakers.Contains(t.Value))
        ' Runs after AutoTotals and SinglePackPartition because it reads both of them.
        Dim columnProblem = ReadResultColumns(tokens, sources, used, verdict)
        If columnProblem IsNot Nothing Then Return Refuse(verdict, columnProblem)
        verdict.Ok = True
        Return verdict
    End Function

    ''' <summary>One table source at index: a pack or CTE name, or a derived table, with its alias.</summary>
    Private Shared Function ReadSource(tokens As List(Of Token), index As Integer, catalogue As Dictionary(Of String, Pack),
                                       ctes As HashSet(Of String), sources As Dictionary(Of String, Pack),
                                       used As List(Of Pack), skip As HashSet(Of Integer)) As String
        ' Returns Nothing on success or a refusal message. It adds packs to used, names to
        ' sources, and their indices to skip.
        If index >= tokens.Count Then Return "الاستعلام ناقص."
        Dim t = tokens(index)
        Dim after As Integer
        If IsSymbol(t, "(") Then
            ' Closing returns -1 on failure, which gives after = 0 and the refusal below.
            after = Closing(tokens, index) + 1
            If after <= 0 Then Return "أقواس الاستعلام غير متوازنة."
        ElseIf t.Type = TokenType.Word Then
            ' A dotted name (schema.table) or a name followed by "(" (a function) is refused as a
            ' source.
            If index + 1 < tokens.Count AndAlso (IsSymbol(tokens(index + 1), ".") OrElse IsSymbol(tokens(index + 1), "(")) Then
                Return "المصدر " & t.Value & " غير مسموح؛ اقرأ من حزم البيانات فقط."
            End If
            Dim pack As Pack = Nothing
            If catalogue.TryGetValue(t.Value, pack) Then
                used.Add(pack)
                ' The same pack read twice adds two entries to used, which later clears
                ' SinglePackPartition.
                sources(t.Value) = pack
            ElseIf ctes.Contains(t.Value) Then
                ' A CTE is recorded with no pack, so owner.column under it is not checked against
                ' any column list.
                sources(t.Value) = Nothing
            Else
                Return "الحزمة " & t.Value & " غير موجودة أو غير متاحة لك."
            End If
            skip.Add(index)
            after = index + 1
        Else
            Return "مصدر بيانات غير صالح."
        End If
        ' An optional alias, with or without AS, gets the same pack as the source it names; a
        ' derived table's alias gets Nothing.
        If after < tokens.Count AndAlso IsWord(tokens(after), "AS") Then after += 1
        If after < tokens.Count AndAlso tokens(after).Type = TokenType.Word AndAlso Not Keywords.Contains(tokens(after).Value) Then
            Dim owner As Pack = Nothing
            If t.Type = TokenType.Word Then sources.TryGetValue(t.Value, owner)
            sources(tokens(after).Value) = owner
            skip.Add(after)
        End If
        Return Nothing
    End Function

    ''' <summary>The columns of the first top-level SELECT: each needs a name, taken from AS or from a
    ''' plain column reference.</summary>
    Private Shared Function ReadResultColumns(tokens As List(Of Token), sources As Dictionary(Of String, Pack), used As List(Of Pack), verdict As Verdict) As String
        ' In "WITH c AS (SELECT ...) SELECT ..." the CTE's SELECT sits at depth 1, so the outer
        ' SELECT at depth 0 is the one read.
        Dim start = tokens.FindIndex(Function(t) t.Depth = 0 AndAlso IsWord(t, "SELECT"))
        If start < 0 Then Return "يقبل الحارس استعلام SELECT واحدًا فقط."
        Dim i = start + 1
        ' Leading DISTINCT, ALL and TOP are skipped. "TOP 10" skips one token, while "TOP (n)"
        ' skips past its ")", then PERCENT and WITH TIES.
        If i < tokens.Count AndAlso (IsWord(tokens(i), "DISTINCT") OrElse IsWord(tokens(i), "ALL")) Then i += 1
        If i < tokens.Count AndAlso IsWord(tokens(i), "TOP") Then
            i += 1
            i = If(i < tokens.Count AndAlso IsSymbol(tokens(i), "("), Closing(tokens, i) + 1, i + 1)
            If i < tokens.Count AndAlso IsWord(tokens(i), "PERCENT") Then i += 1
            If i + 1 < tokens.Count AndAlso IsWord(tokens(i), "WITH") AndAlso IsWord(tokens(i + 1), "TIES") Then i += 2
        End If
        Dim item As New List(Of Token)
        ' The loop runs one step past the last token, so the final item is closed even when there
        ' is no FROM.
        Do While i <= tokens.Count
            ' Only commas at depth 0 split items; commas inside calls such as ROUND(x, 2) are at
            ' depth 1.
            Dim finished = i = tokens.Count OrElse (tokens(i).Depth = 0 AndAlso (IsWord(tokens(i), "FROM") OrElse IsSymbol(tokens(i), ",")))
            If finished Then
                Dim summed As PackColumn = Nothing
                Dim column = Describe(item, sources, used, summed)
                If column Is Nothing Then Return "كل عمود ناتج يحتاج اسمًا مختلفًا (AS)."
                ' Output names must differ ignoring case; a missing name gives the same refusal.
                If verdict.Columns.Any(Function(c) String.Equals(c.Name, column.Name, StringComparison.OrdinalIgnoreCase)) Then Return "كل عمود ناتج يحتاج اسمًا مختلفًا (AS)."
                ' When several fact packs are joined, no column is marked Additive.
                If Not verdict.AutoTotals Then column.Additive = False
                verdict.Columns.Add(column)
                ' Records SUM(measure) columns so that their totals can be taken from the pack
                ' itself.
                If verdict.SinglePackPartition AndAlso summed IsNot Nothing Then
                    verdict.PlainSums.Add(New PlainSum With {.ResultColumn = column.Name, .PackName = used(0).Name, .Measure = summed.Name})
                End If
                item.Clear()
                If i = tokens.Count OrElse IsWord(tokens(i), "FROM") Then Exit Do
            Else
                item.Add(tokens(i))
            End If
            i += 1
        Loop
        Return Nothing
    End Function

    ''' <summary>summed: the pack measure when the column is SUM of it.</summary>
    Private Shared Function Describe(item As List(Of Token), sources As Dictionary(Of String, Pack), used As List(Of Pack), ByRef summed As PackColumn) As ResultColumn
        ' Returns Nothing when the item has no usable name. summed is set only for SUM over a pack
        ' measure.
        If item.Count = 0 Then Return Nothing
        Dim name As String = Nothing
        Dim expression = item
        ' A trailing "AS name" gives the name and is cut off; "x AS total" leaves only x as the
        ' expression.
        If item.Count >= 3 AndAlso IsWord(item(item.Count - 2), "AS") AndAlso item(item.Count - 1).Type = TokenType.Word Then
            name = item(item.Count - 1).Value
            expression = item.Take(item.Count - 2).ToList()
        End If
        Dim source = SourceColumn(expression, sources, used)
        ' Without AS, only a plain reference of up to three tokens gets a name: its last word, so
        ' "s.amount" is named amount.
        If name Is Nothing Then
            If source Is Nothing OrElse expression.Count > 3 Then Return Nothing
            name = expression(expression.Count - 1).Value
        End If
        Dim result As New ResultColumn With {.Name = name}
        ' head is the upper-cased function name when the item opens with "word(", otherwise empty.
        Dim head = If(expression(0).Type = TokenType.Word AndAlso expression.Count > 1 AndAlso IsSymbol(expression(1), "("), expression(0).Value.ToUpperInvariant(), "")
        ' COUNT and COUNT_BIG are numeric and additive whatever they count.
        If head = "COUNT" OrElse head = "COUNT_BIG" Then
            result.Kind = ColumnKind.Number : result.Additive = True
            Return result
        End If
        Dim inner = source
        ' The argument lies between "SUM(" and the final ")". For SUM ( s . amount ), which is 6
        ' tokens, skipping 2 and taking 3 leaves s . amount.
        If (head = "SUM" OrElse head = "AVG" OrElse head = "MIN" OrElse head = "MAX") AndAlso IsSymbol(expression(expression.Count - 1), ")") Then
            inner = SourceColumn(expression.Skip(2).Take(expression.Count - 3).ToList(), sources, used)
        ElseIf expression.Count > 3 Then
            inner = Nothing
        End If
        If inner Is Nothing Then Return result
        result.Role = inner.Role
        If inner.Kind <> MeasureKind.None Then
            If head = "SUM" Then summed = inner
            result.Kind = ColumnKind.Number
            ' SUM or a plain reference over a base amount, base quantity or count is additive;
            ' AVG, MIN and MAX are numeric but not additive.
            result.Additive = (head = "SUM" OrElse head = "") AndAlso
                (inner.Kind = MeasureKind.BaseAmount OrElse inner.Kind = MeasureKind.BaseQuantity OrElse inner.Kind = MeasureKind.Count)
        End If
        Return result
    End Function

    ''' <summary>The pack column a plain reference (column or owner.column) names, or Nothing.</summary>
    Private Shared Function SourceColumn(expression As List(Of Token), sources As Dictionary(Of String, Pack), used As List(Of Pack)) As PackColumn
        ' A bare name resolves to the first pack in used order that has such a column.
        If expression.Count = 1 AndAlso expression(0).Type = TokenType.Word Then
            Return used.Select(Function(p) FindColumn(p, expression(0).Value)).FirstOrDefault(Function(c) c IsNot Nothing)
        End If
        If expression.Count = 3 AndAlso expression(0).Type = TokenType.Word AndAlso IsSymbol(expression(1), ".") AndAlso expression(2).Type = TokenType.Word Then
            Dim owner As Pack = Nothing
            ' An owner mapped to Nothing (a CTE or derived table) yields no pack column.
            If sources.TryGetValue(expression(0).Value, owner) AndAlso owner IsNot Nothing Then Return FindColumn(owner, expression(2).Value)
        End If
        Return Nothing
    End Function

    Private Shared Function FindColumn(pack As Pack, name As String) As PackColumn
        If pack Is Nothing OrElse pack.Columns Is Nothing Then Return Nothing
        Return pack.Columns.FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Stops at the first problem and returns the tokens read so far; the caller uses them only
    ''' when problem stays Nothing.
    ''' </summary>
    Private Shared Function Tokenize(text As String, ByRef problem As String) As List(Of Token)
        Dim tokens As New List(Of Token)
        Dim depth = 0
        Dim i = 0
        Do While i < text.Length
            Dim ch = text(i)
            If Char.IsWhiteSpace(ch) Then
                i += 1 : Continue Do
            End If
            If (ch = "-"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "-"c) OrElse (ch = "/"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "*"c) Then
                problem = "التعليقات غير مسموحة في الاستعلام." : Return tokens
            End If
            Dim token As New Token With {.Depth = depth}
            ' Handles '...' and N'...' strings; a doubled quote inside a string is part of the
            ' text, not its end.
            If ch = "'"c OrElse ((ch = "N"c OrElse ch = "n"c) AndAlso i + 1 < text.Length AndAlso text(i + 1) = "'"c) Then
                Dim j = If(ch = "'"c, i + 1, i + 2)
                Do
                    If j >= text.Length Then problem = "نص غير مغلق في الاستعلام." : Return tokens
                    If text(j) = "'"c Then
                        If j + 1 < text.Length AndAlso text(j + 1) = "'"c Then j += 2 : Continue Do
                        Exit Do
                    End If
                    j += 1
                Loop
                token.Type = TokenType.Text : token.Value = text.Substring(i, j - i + 1) : i = j + 1
            ElseIf ch = "["c OrElse ch = """"c Then
                ' A bracketed or quoted name ends at the first matching closing character, and its
                ' content becomes a Word.
                Dim close = text.IndexOf(If(ch = "["c, "]"c, """"c), i + 1)
                If close < 0 Then problem = "اسم غير مغلق في الاستعلام." : Return tokens
                token.Type = TokenType.Word : token.Value = text.Substring(i + 1, close - i - 1) : i = close + 1
            ElseIf Char.IsLetter(ch) OrElse ch = "_"c OrElse ch = "#"c Then
                Dim j = i
                Do While j < text.Length AndAlso (Char.IsLetterOrDigit(text(j)) OrElse text(j) = "_"c OrElse text(j) = "#"c OrElse text(j) = "$"c)
                    j += 1
                Loop
                token.Type = TokenType.Word : token.Value = text.Substring(i, j - i) : i = j
            ElseIf Char.IsDigit(ch) OrElse (ch = "."c AndAlso i + 1 < text.Length AndAlso Char.IsDigit(text(i + 1))) Then
                Dim j = i
                Do While j < text.Length AndAlso (Char.IsDigit(text(j)) OrElse text(j) = "."c)
                    j += 1
                Loop
                token.Type = TokenType.Number : token.Value = text.Substring(i, j - i) : i = j
            ElseIf ch = "@"c Then
                Dim j = i + 1
                Do While j < text.Length AndAlso (Char.IsLetterOrDigit(text(j)) OrElse text(j) = "_"c OrElse text(j) = "@"c)
                    j += 1
                Loop
                token.Type = TokenType.Variable : token.Value = text.Substring(i, j - i) : i = j
                If Not Variables.Contains(token.Value) Then problem = "المتغير " & token.Value & " غير مسموح؛ المتاح @date_from و@date_to و@fy_start و@today." : Return tokens
            ElseIf ch = ";"c Then
                problem = "يقبل الحارس جملة واحدة فقط." : Return tokens
            Else
                token.Type = TokenType.Symbol : token.Value = ch.ToString() : i += 1
                ' "(" keeps the depth it was read at and then raises the level; ")" lowers the
                ' level first and takes the lowered value.
                If ch = "("c Then
                    depth += 1
                ElseIf ch = ")"c Then
                    depth -= 1
                    token.Depth = depth
                    If depth < 0 Then problem = "أقواس الاستعلام غير متوازنة." : Return tokens
                End If
            End If
            tokens.Add(token)
        Loop
        ' A "(" left unclosed at the end sets the same problem as a stray ")".
        If depth <> 0 Then problem = "أقواس الاستعلام غير متوازنة."
        Return tokens
    End Function

    ''' <summary>The index of the ")" closing the "(" at open, or -1.</summary>
    Private Shared Function Closing(tokens As List(Of Token), open As Integer) As Integer
        Dim depth = tokens(open).Depth
        For j = open + 1 To tokens.Count - 1
            If IsSymbol(tokens(j), ")") AndAlso tokens(j).Depth = depth Then Return j
        Next
        Return -1
    End Function

    Private Shared Function IsWord(t As Token, value As String) As Boolean
        Return t.Type = TokenType.Word AndAlso String.Equals(t.Value, value, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function IsSymbol(t As Token, value As String) As Boolean
        Return t.Type = TokenType.Symbol AndAlso t.Value = value
    End Function

    ''' <summary>
    ''' Leaves every other field of the verdict as it was.
    ''' </summary>
    Private Shared Function Refuse(verdict As Verdict, message As String) As Verdict
        verdict.Ok = False
        verdict.Message = message
        Return verdict
    End Function
End Class
