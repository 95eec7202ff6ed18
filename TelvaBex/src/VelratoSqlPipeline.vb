' Cleans SQL text (such as model output) into a single row-capped SELECT and runs it.
' PrepareSafeSelectQuery strips code fences and scans a copy with literals, comments and bracketed
' names blanked out. It rejects the query on structural limits or keyword patterns, then checks
' the objects named after FROM and JOIN against an allow-list, leaving out CTE names. Finally it
' inserts or lowers a TOP clause. ExecuteSafeSelect runs the prepared text and fills a DataTable.
' Every rejection throws a plain Exception with a user-facing message, and all state is shared
' read-only regex and constant fields.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class VelratoSqlPipeline
    ''' <summary>
    ''' The constructor is private and every member is Shared, so the class is only used through its
    ''' static functions.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' These are default ceilings. Callers of PrepareSafeSelectQuery can override the join and
    ''' subquery limits, but the CTE limit is fixed.
    ''' </summary>
    Private Const MaxJoinCount As Integer = 6
    Private Const MaxSubqueryCount As Integer = 3
    Private Const MaxCteCount As Integer = 2

    ''' <summary>
    ''' This is matched whole-word against the whole lowercased query, string literals included, so
    ''' a literal containing "update" is rejected too. Because "into" is listed, SELECT ... INTO is
    ''' rejected.
    ''' </summary>
    Private Shared ReadOnly DangerousKeywordPattern As New Regex(
        "\b(delete|update|insert|drop|alter|exec|execute|merge|truncate|create|grant|revoke|backup|restore|attach|detach|kill|deny|into)\b",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    Private Shared ReadOnly DangerousRuntimePattern As New Regex(
        "\b(waitfor|xp_|sp_|openrowset|opendatasource|openquery|bulk\s+insert|dbcc)\b",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' This covers @@ variables, information_schema, a sys schema prefix (also as "[sys]."), the
    ''' legacy catalog tables, and three-part names that start with a system database.
    ''' </summary>
    Private Shared ReadOnly SystemReferencePattern As New Regex(
        "(@@|\binformation_schema\b|\bsys\b\]?\s*\.|\bsysobjects\b|\bsyscolumns\b|\bmaster\b\.|\bmsdb\b\.|\bmodel\b\.|\btempdb\b\.)",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Each name after FROM or JOIN is captured, with up to three dot-separated parts, plain or
    ''' bracketed. The repeated obj group also collects comma-separated items with optional aliases,
    ''' so "FROM a x, dbo.b" captures "a" and "dbo.b". The lookahead skips derived tables such as
    ''' "FROM (".
    ''' </summary>
    Private Shared ReadOnly ObjectReferencePattern As New Regex(
        "\b(?:from|join)\s+(?!\()(?<obj>(?:\[[^\]]+\]|\w+)(?:\.(?:\[[^\]]+\]|\w+)){0,2})(?:(?:\s+(?:as\s+)?\w+)?\s*,\s*(?!\()(?<obj>(?:\[[^\]]+\]|\w+)(?:\.(?:\[[^\]]+\]|\w+)){0,2}))*",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Multiline lets ^ match at a line start. A name counts when it follows WITH at a line start
    ''' or a comma, and is followed by AS (. So "WITH a AS (...), b AS (...)" yields a and b.
    ''' </summary>
    Private Shared ReadOnly CteNamePattern As New Regex(
        "(?:^\s*with\s+|,\s*)(\[[^\]]+\]|\w+)\s+as\s*\(",
        RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Group 1 is DISTINCT, group 2 the row number and group 3 PERCENT. The parentheses are
    ''' optional, so both TOP 10 and TOP (10) match.
    ''' </summary>
    Private Shared ReadOnly TopPattern As New Regex(
        "^\s*select\s+(distinct\s+)?top\s*\(?\s*(\d+)\s*\)?\s+(percent\s+)?",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    Private Shared ReadOnly DistinctSelectPattern As New Regex(
        "^\s*select\s+distinct\s+",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    Private Shared ReadOnly SelectPattern As New Regex(
        "^\s*select\s+",
        RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' AnalyzeStructure fills these counters from the sanitized copy, and ValidateStructure judges
    ''' them.
    ''' </summary>
    Private NotInheritable Class SqlStructureInfo
        Public Property StartsWithSelectOrWith As Boolean
        Public Property HasSemicolon As Boolean
        Public Property HasComment As Boolean
        Public Property HasUnbalancedParentheses As Boolean
        Public Property TopLevelSelectCount As Integer
        Public Property JoinCount As Integer
        Public Property SubqueryCount As Integer
        Public Property CteCount As Integer
        Public Property TopLevelSetOperatorCount As Integer
    End Class

    ''' <summary>
    ''' Every ``` fence marker, with or without a sql or json tag, is removed wherever it appears. A
    ''' "sql:" label is removed only at the very start, because ^ is not multiline here. Then
    ''' whitespace and trailing semicolons are trimmed. For example, "```sql\nSELECT 1;\n```"
    ''' becomes "SELECT 1". Null input gives "".
    ''' </summary>
    Public Shared Function CleanModelSql(raw As String) As String
        Dim value As String = If(raw, "")

        value = Regex.Replace(value, "```(?:sql|json)?", "", RegexOptions.IgnoreCase)
        value = Regex.Replace(value, "^\s*sql\s*:\s*", "", RegexOptions.IgnoreCase)

        Return value.Trim().TrimEnd(";"c)
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: clean, structure, leading keyword, dangerous patterns, allowed
    ''' objects, then TOP. The first failure throws. On success the cleaned text is returned with
    ''' TOP applied.
    ''' </summary>
    Public Shared Function PrepareSafeSelectQuery(
            rawQuery As String,
            allowedObjects As IEnumerable(Of String),
            maxRows As Integer?,
            Optional maxJoinCountOverride As Integer? = Nothing,
            Optional maxSubqueryCountOverride As Integer? = Nothing) As String
        Dim normalized As String = CleanModelSql(rawQuery)

        If String.IsNullOrWhiteSpace(normalized) Then Throw New Exception("الاستعلام فارغ.")

        ' CleanModelSql has already removed any trailing semicolon, so HasSemicolon only trips on
        ' one inside the statement.
        Dim info As SqlStructureInfo = AnalyzeStructure(normalized)
        ValidateStructure(info, maxJoinCountOverride, maxSubqueryCountOverride)

        Dim lower As String = normalized.ToLowerInvariant()
        If Not lower.StartsWith("select") AndAlso Not lower.StartsWith("with") Then
            Throw New Exception("يسمح فقط باستعلامات SELECT.")
        End If

        If DangerousKeywordPattern.IsMatch(lower) Then
            Throw New Exception("الاستعلام يحتوي على أوامر غير مسموح بها.")
        End If

        If DangerousRuntimePattern.IsMatch(lower) OrElse SystemReferencePattern.IsMatch(lower) Then
            Throw New Exception("الاستعلام يشير إلى أوامر أو مكونات نظام غير آمنة.")
        End If

        ' Allowed names are normalized the same way as referenced ones, so "[dbo].[Orders]" and
        ' "orders" compare equal. When the resulting set is empty, the membership check below is
        ' not applied.
        Dim allowed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If allowedObjects IsNot Nothing Then
            For Each obj As String In allowedObjects
                Dim normalizedObj As String = NormalizeSqlObjectName(obj)
                If normalizedObj <> "" Then allowed.Add(normalizedObj)
            Next
        End If

        ' Literals are masked so text such as 'from x' inside a string is not read as a table
        ' reference. Bracketed identifiers stay intact.
        Dim literalFree As String = MaskStringLiterals(normalized)
        Dim referencedObjects As List(Of String) = ExtractSqlObjects(literalFree)
        If referencedObjects.Count = 0 Then Throw New Exception("تعذر تحديد الجدول أو العرض المستهدف في الاستعلام.")

        ' A CTE name is skipped unless it is also used after FROM or JOIN before its own
        ' declaration. In "WITH a AS (SELECT * FROM b), b AS (...)", b is checked like a real
        ' table.
        Dim cteNames As HashSet(Of String) = ExtractCteNames(normalized)
        ' This becomes true only when at least one non-CTE name passes every check. A query that
        ' reads only CTEs that themselves read no table is rejected.
        Dim hasRealObjectReference As Boolean = False

        For Each objectName In referencedObjects
            If objectName = "" Then Continue For

            If cteNames.Contains(objectName) AndAlso Not IsReferencedBeforeCteDeclaration(literalFree, objectName) Then Continue For

            ' This is a prefix test, so any object whose name begins with those letters (for
            ' example "SystemLog") is refused as well.
            If objectName.StartsWith("sys", StringComparison.OrdinalIgnoreCase) OrElse
                    objectName.StartsWith("information_schema", StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("لا يسمح بالوصول إلى جداول النظام.")
            End If

            If allowed.Count > 0 AndAlso Not allowed.Contains(objectName) Then
                Throw New Exception("الاستعلام يشير إلى جدول أو عرض غير مسموح: " & objectName)
            End If

            hasRealObjectReference = True
        Next

        If Not hasRealObjectReference Then
            Throw New Exception("تعذر تحديد الجدول أو العرض المستهدف في الاستعلام.")
        End If

        ' When maxRows is null or at most zero, the query comes back unchanged apart from
        ' cleaning.
        Return EnsureTopLimit(normalized, maxRows)
    End Function

    Public Shared Function ExecuteSafeSelect(connStr As String, rawQuery As String, allowedObjects As IEnumerable(Of String), maxRows As Integer?, timeoutSeconds As Integer) As DataTable
        ' No overrides are passed here, so the default join and subquery limits apply.
        Dim safeQuery As String = PrepareSafeSelectQuery(rawQuery, allowedObjects, maxRows)
        Dim result As New DataTable()

        Using conn As New SqlConnection(connStr)
            conn.Open()
            Using adapter As New SqlDataAdapter(safeQuery, conn)
                ' The timeout is floored at 5 seconds, so 0 or 2 becomes 5 rather than the
                ' command's 0 value, which means no timeout.
                adapter.SelectCommand.CommandTimeout = Math.Max(5, timeoutSeconds)
                adapter.Fill(result)
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' For a WITH query, TOP goes into the first SELECT at parenthesis depth 0, and everything
    ''' before it is kept verbatim. For example, "WITH a AS (SELECT x FROM t) SELECT * FROM a" with
    ''' 50 gives "...) SELECT TOP 50 * FROM a". An index of 0 or -1 applies the limit to the whole
    ''' text.
    ''' </summary>
    Public Shared Function EnsureTopLimit(query As String, maxRows As Integer?) As String
        Dim normalized As String = If(query, "").Trim()
        If normalized = "" Then Return normalized
        If Not maxRows.HasValue OrElse maxRows.Value <= 0 Then Return normalized

        Dim safeLimit As Integer = Math.Max(1, maxRows.Value)
        Dim outerSelectIndex As Integer = FindOuterSelectIndex(normalized)

        If outerSelectIndex > 0 Then
            Dim prefix As String = normalized.Substring(0, outerSelectIndex)
            Dim selectPart As String = normalized.Substring(outerSelectIndex)
            Return prefix & ApplyTopLimitToSelect(selectPart, safeLimit)
        End If

        Return ApplyTopLimitToSelect(normalized, safeLimit)
    End Function

    ''' <summary>
    ''' An existing TOP n is kept when it is between 1 and limit and not PERCENT. Otherwise it is
    ''' replaced and DISTINCT is preserved. With limit 100, "SELECT TOP 20 *" stays as it is, while
    ''' "SELECT TOP (500) *" and "SELECT TOP 5 PERCENT *" both become "SELECT TOP 100 *". A number
    ''' too large for Integer fails TryParse and is replaced.
    ''' </summary>
    Private Shared Function ApplyTopLimitToSelect(selectQuery As String, limit As Integer) As String
        Dim normalized As String = If(selectQuery, "").Trim()
        If normalized = "" Then Return normalized

        Dim topMatch As Match = TopPattern.Match(normalized)
        If topMatch.Success Then
            Dim existingTop As Integer = 0
            If Not topMatch.Groups(3).Success AndAlso Integer.TryParse(topMatch.Groups(2).Value, existingTop) AndAlso existingTop > 0 AndAlso existingTop <= limit Then
                Return normalized
            End If

            Dim distinctPart As String = If(String.IsNullOrWhiteSpace(topMatch.Groups(1).Value), "", "DISTINCT ")
            Return TopPattern.Replace(normalized, "SELECT " & distinctPart & "TOP " & limit.ToString & " ", 1)
        End If

        ' TOP is placed after DISTINCT, because T-SQL needs that order.
        If DistinctSelectPattern.IsMatch(normalized) Then
            Return DistinctSelectPattern.Replace(normalized, "SELECT DISTINCT TOP " & limit.ToString & " ", 1)
        End If

        ' If the text does not start with SELECT, nothing matches and it is returned unchanged.
        Return SelectPattern.Replace(normalized, "SELECT TOP " & limit.ToString & " ", 1)
    End Function

    ''' <summary>
    ''' The scan tracks parenthesis depth outside single-quoted strings and returns the first
    ''' whole-word "select" at depth 0. In "WITH a AS (SELECT 1 AS x) SELECT x FROM a", the inner
    ''' SELECT sits at depth 1, so the second one's position is returned.
    ''' </summary>
    Private Shared Function FindOuterSelectIndex(query As String) As Integer
        Dim normalized As String = If(query, "")
        If normalized = "" Then Return -1

        Dim depth As Integer = 0
        Dim inString As Boolean = False

        For i As Integer = 0 To normalized.Length - 1
            Dim ch As Char = normalized(i)

            If ch = "'"c Then
                ' A doubled quote inside a string is an escaped quote. Bumping i skips its second
                ' character, so string state does not flip.
                If inString AndAlso i + 1 < normalized.Length AndAlso normalized(i + 1) = "'"c Then
                    i += 1
                    Continue For
                End If

                inString = Not inString
                Continue For
            End If

            If inString Then Continue For

            If ch = "("c Then
                depth += 1
                Continue For
            End If

            If ch = ")"c Then
                ' Depth is floored at 0, so a stray ")" cannot make a later depth-0 SELECT look
                ' nested.
                depth = Math.Max(0, depth - 1)
                Continue For
            End If

            If depth = 0 AndAlso i + 5 < normalized.Length AndAlso
                    String.Compare(normalized, i, "select", 0, 6, StringComparison.OrdinalIgnoreCase) = 0 Then

                ' Both neighbours must be non-word characters, so "selected" or "x_select" are not
                ' taken for the keyword.
                Dim before As Boolean = i = 0 OrElse Not (Char.IsLetterOrDigit(normalized(i - 1)) OrElse normalized(i - 1) = "_"c)
                Dim afterPos As Integer = i + 6
                Dim after As Boolean = afterPos >= normalized.Length OrElse Not (Char.IsLetterOrDigit(normalized(afterPos)) OrElse normalized(afterPos) = "_"c)

                If before AndAlso after Then Return i
            End If
        Next

        Return If(normalized.StartsWith("select", StringComparison.OrdinalIgnoreCase), 0, -1)
    End Function

    ''' <summary>
    ''' Names are returned in order of first appearance and de-duplicated case-insensitively,
    ''' keeping the first spelling. Blank and derived-table captures are dropped after
    ''' normalization.
    ''' </summary>
    Public Shared Function ExtractSqlObjects(query As String) As List(Of String)
        Dim result As New List(Of String)()
        If String.IsNullOrWhiteSpace(query) Then Return result

        For Each m As Match In ObjectReferencePattern.Matches(query)
            For Each c As Capture In m.Groups("obj").Captures
                Dim name As String = NormalizeSqlObjectName(c.Value)
                If Not String.IsNullOrWhiteSpace(name) Then
                    Dim exists As Boolean = False
                    For Each item In result
                        If String.Equals(item, name, StringComparison.OrdinalIgnoreCase) Then
                            exists = True
                            Exit For
                        End If
                    Next
                    If Not exists Then result.Add(name)
                End If
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' All brackets are removed before splitting, so "[dbo].[Orders]" becomes "Orders", while
    ''' "db.dbo.Orders" keeps all three parts. A token starting with "(" is a derived table and
    ''' yields "".
    ''' </summary>
    Public Shared Function NormalizeSqlObjectName(token As String) As String
        Dim value As String = If(token, "").Trim()
        If value = "" Then Return ""
        If value.StartsWith("(") Then Return ""
        value = value.Replace("[", "").Replace("]", "")
        If value.Contains(".") Then
            Dim parts As String() = value.Split("."c)
            ' Only the default dbo schema is dropped; another schema or database stays in the name,
            ' so an allow-list of bare table names does not match it.
            If parts.Length = 2 AndAlso String.Equals(parts(0).Trim(), "dbo", StringComparison.OrdinalIgnoreCase) Then value = parts(1)
        End If
        Return value.Trim()
    End Function

    ''' <summary>
    ''' Bracketed identifiers are tried first and returned unchanged, so a quote inside brackets
    ''' never opens a literal. Each quoted literal, including '' escapes, becomes one space. For
    ''' example, "n = 'a from b'" becomes "n =  ".
    ''' </summary>
    Private Shared Function MaskStringLiterals(query As String) As String
        Return Regex.Replace(If(query, ""), "(\[[^\]]*\])|'(?:[^']|'')*'",
            Function(m As Match) If(m.Groups(1).Success, m.Value, " "))
    End Function

    ''' <summary>
    ''' The position of the name's first declaration is compared with every FROM or JOIN capture of
    ''' the same name. Both come from the same string, so the indexes are comparable. A name that is
    ''' never declared returns False.
    ''' </summary>
    Private Shared Function IsReferencedBeforeCteDeclaration(query As String, cteName As String) As Boolean
        Dim declarationIndex As Integer = -1
        For Each m As Match In CteNamePattern.Matches(query)
            If String.Equals(NormalizeSqlObjectName(m.Groups(1).Value), cteName, StringComparison.OrdinalIgnoreCase) Then
                declarationIndex = m.Groups(1).Index
                Exit For
            End If
        Next
        If declarationIndex < 0 Then Return False

        For Each m As Match In ObjectReferencePattern.Matches(query)
            For Each c As Capture In m.Groups("obj").Captures
                If c.Index < declarationIndex AndAlso
                        String.Equals(NormalizeSqlObjectName(c.Value), cteName, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Results are used in two places: to exempt CTE names from the allow-list, and (on the
    ''' sanitized copy) to count CTEs against MaxCteCount.
    ''' </summary>
    Private Shared Function ExtractCteNames(query As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If String.IsNullOrWhiteSpace(query) Then Return result

        For Each m As Match In CteNamePattern.Matches(query)
            Dim name As String = NormalizeSqlObjectName(m.Groups(1).Value)
            If name <> "" Then result.Add(name)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Identifier tokens are read at the current parenthesis depth. JOIN counts at any depth.
    ''' SELECT at depth 0 is top-level, and SELECT or WITH inside parentheses counts as a subquery,
    ''' so each CTE body counts too. "WITH a AS (SELECT 1) SELECT * FROM a" gives one top-level
    ''' select, one subquery and one CTE. A UNION inside parentheses is not counted as a set
    ''' operator.
    ''' </summary>
    Private Shared Function AnalyzeStructure(query As String) As SqlStructureInfo
        Dim info As New SqlStructureInfo()
        Dim sanitized As String = StripSqlStringsCommentsAndBracketedNames(query, info)
        Dim trimmed As String = sanitized.TrimStart()

        info.StartsWithSelectOrWith = trimmed.StartsWith("select", StringComparison.OrdinalIgnoreCase) OrElse
            trimmed.StartsWith("with", StringComparison.OrdinalIgnoreCase)

        info.CteCount = ExtractCteNames(sanitized).Count

        Dim parenDepth As Integer = 0
        Dim i As Integer = 0

        While i < sanitized.Length
            Dim ch As Char = sanitized(i)

            If ch = "("c Then
                parenDepth += 1
                i += 1
                Continue While
            End If

            If ch = ")"c Then
                ' A ")" with no open "(" is flagged but leaves depth at 0. Any depth left over at
                ' the end is flagged below.
                If parenDepth = 0 Then
                    info.HasUnbalancedParentheses = True
                Else
                    parenDepth -= 1
                End If
                i += 1
                Continue While
            End If

            ' Tokens start with a letter or underscore and run through digits too, so "t1" is one
            ' token. Numbers and symbols are skipped one character at a time.
            If Char.IsLetter(ch) OrElse ch = "_"c Then
                Dim startIndex As Integer = i
                i += 1
                While i < sanitized.Length AndAlso (Char.IsLetterOrDigit(sanitized(i)) OrElse sanitized(i) = "_"c)
                    i += 1
                End While

                Dim token As String = sanitized.Substring(startIndex, i - startIndex).ToLowerInvariant()
                If token = "" Then Continue While

                If token = "join" Then info.JoinCount += 1

                If parenDepth = 0 Then
                    If token = "select" Then
                        info.TopLevelSelectCount += 1
                    ElseIf token = "union" OrElse token = "except" OrElse token = "intersect" Then
                        info.TopLevelSetOperatorCount += 1
                    End If
                Else
                    If token = "select" OrElse token = "with" Then info.SubqueryCount += 1
                End If

                Continue While
            End If

            i += 1
        End While

        If parenDepth <> 0 Then info.HasUnbalancedParentheses = True

        Return info
    End Function

    ''' <summary>
    ''' Each literal, bracketed name, comment and semicolon becomes a single space. This stops
    ''' keywords inside them from being counted and keeps the tokens on either side apart. It also
    ''' sets HasComment and HasSemicolon on info. An unterminated literal, bracket or block comment
    ''' consumes the rest of the text.
    ''' </summary>
    Private Shared Function StripSqlStringsCommentsAndBracketedNames(query As String, info As SqlStructureInfo) As String
        Dim sb As New StringBuilder()
        Dim i As Integer = 0

        While i < query.Length
            Dim ch As Char = query(i)

            If ch = "'"c Then
                sb.Append(" "c)
                i += 1
                While i < query.Length
                    If query(i) = "'"c Then
                        If i + 1 < query.Length AndAlso query(i + 1) = "'"c Then
                            i += 2
                            Continue While
                        End If
                        i += 1
                        Exit While
                    End If
                    i += 1
                End While
                Continue While
            End If

            If ch = "["c Then
                sb.Append(" "c)
                i += 1
                While i < query.Length AndAlso query(i) <> "]"c
                    i += 1
                End While
                If i < query.Length Then i += 1
                Continue While
            End If

            If ch = "-"c AndAlso i + 1 < query.Length AndAlso query(i + 1) = "-"c Then
                info.HasComment = True
                i += 2
                ' The line comment stops before CR or LF, and those characters are then copied as
                ' ordinary text.
                While i < query.Length AndAlso query(i) <> ControlChars.Cr AndAlso query(i) <> ControlChars.Lf
                    i += 1
                End While
                sb.Append(" "c)
                Continue While
            End If

            If ch = "/"c AndAlso i + 1 < query.Length AndAlso query(i + 1) = "*"c Then
                info.HasComment = True
                i += 2
                While i + 1 < query.Length AndAlso (query(i) <> "*"c OrElse query(i + 1) <> "/"c)
                    i += 1
                End While
                If i + 1 < query.Length Then i += 2
                sb.Append(" "c)
                Continue While
            End If

            If ch = ";"c Then
                info.HasSemicolon = True
                sb.Append(" "c)
                i += 1
                Continue While
            End If

            sb.Append(ch)
            i += 1
        End While

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Checks run in this order, so the first matching rule decides the message.
    ''' TopLevelSelectCount must be exactly 1, which rejects a WITH with no final SELECT. An
    ''' override of 0 forbids any join or any subquery, which includes CTE bodies.
    ''' </summary>
    Private Shared Sub ValidateStructure(info As SqlStructureInfo,
            Optional maxJoinCountOverride As Integer? = Nothing,
            Optional maxSubqueryCountOverride As Integer? = Nothing)
        If info Is Nothing Then Throw New Exception("تعذر تحليل بنية الاستعلام.")
        If info.HasComment Then Throw New Exception("الاستعلام يحتوي على تعليقات غير مسموح بها.")
        If info.HasSemicolon Then Throw New Exception("يسمح باستعلام واحد فقط بدون فاصلة منقوطة.")
        If Not info.StartsWithSelectOrWith Then Throw New Exception("يجب أن يبدأ الاستعلام بـ SELECT أو WITH.")
        If info.HasUnbalancedParentheses Then Throw New Exception("الاستعلام غير متوازن من حيث الأقواس.")
        If info.TopLevelSelectCount <> 1 Then Throw New Exception("يسمح باستعلام SELECT رئيسي واحد فقط.")
        If info.TopLevelSetOperatorCount > 0 Then Throw New Exception("عمليات UNION و EXCEPT و INTERSECT غير مسموح بها في هذا المسار.")
        If info.CteCount > MaxCteCount Then Throw New Exception("الاستعلام معقد أكثر من اللازم: عدد CTE كبير.")
        Dim joinLimit As Integer = If(maxJoinCountOverride.HasValue, maxJoinCountOverride.Value, MaxJoinCount)
        If info.JoinCount > joinLimit Then Throw New Exception("الاستعلام معقد أكثر من اللازم: عدد الربوط كبير.")
        Dim subqueryLimit As Integer = If(maxSubqueryCountOverride.HasValue, maxSubqueryCountOverride.Value, MaxSubqueryCount)
        If info.SubqueryCount > subqueryLimit Then Throw New Exception("الاستعلام معقد أكثر من اللازم: عدد الاستعلامات الفرعية كبير.")
    End Sub

End Class
