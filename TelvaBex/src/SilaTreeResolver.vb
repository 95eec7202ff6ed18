' Resolves free-text account references against the TblTree hierarchy and answers related tree
' lookups. Resolve runs a fixed sequence of searches: exact, prefix, contains, then an in-memory
' approximate score. The first stage that returns rows decides the outcome: one row is taken as
' resolved, several become ranked suggestions. LookupById, HasChildAccounts,
' BuildLeafChildAccountSuggestions and ParentNames read the same table by ID. Most queries combine
' the soft-delete predicate with the current user's tree visibility clause. Every row-to-object
' conversion goes through BuildEntity or the option builders, which normalise names with OneLine.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Only shared members; the private constructor keeps the class from being instantiated.
''' </summary>
Public NotInheritable Class SilaTreeResolver

    Private Sub New()
    End Sub

    Public Shared Function Resolve(treeRef As VelratoEntityRef, expectedEntityType As String,
                                   Optional logContext As SilaAiLogContext = Nothing) As SilaEntityResolutionResult
        ' The search text comes from the first non-empty of Text, Name and Code. A Nothing
        ' reference gives an empty term, so the result comes back unresolved with no suggestions.
        Dim sourceText As String = ""
        If treeRef IsNot Nothing Then
            sourceText = If(treeRef.Text, "")
            If sourceText = "" Then sourceText = If(treeRef.Name, "")
            If sourceText = "" Then sourceText = If(treeRef.Code, "")
        End If
        ' Only a Nothing type falls back to "account"; an empty string is kept as given.
        Dim entityType As String = If(expectedEntityType, "account")
        Dim result As New SilaEntityResolutionResult(entityType, sourceText)
        Dim term As String = CleanNameTerm(sourceText)
        ' A term made only of whitespace or trailing punctuation would match everything in the
        ' prefix and contains stages, so it stops here.
        If term = "" Then Return result

        ' SearchTree returns at most 20 rows, so "more than one" also covers a capped list of 20
        ' candidates.
        Dim exact As DataTable = SearchTree(term, "exact", logContext)
        If exact.Rows.Count = 1 Then
            result.ResolvedEntity = BuildEntity(exact.Rows(0), entityType, "exact")
            Call LogAccountResolutionSuccess(logContext, result.ResolvedEntity)
            Return result
        ElseIf exact.Rows.Count > 1 Then
            ' Fixed suggestion scores drop by stage (1, 0.92, 0.8), so callers can tell how loose
            ' the match was.
            result.Suggestions = BuildOptions(exact, entityType, "exact", 1D)
            Call LogAccountResolutionAmbiguous(logContext, entityType, term, "exact", result.Suggestions)
            Return result
        End If

        Dim prefix As DataTable = SearchTree(term, "prefix", logContext)
        If prefix.Rows.Count = 1 Then
            result.ResolvedEntity = BuildEntity(prefix.Rows(0), entityType, "prefix")
            Call LogAccountResolutionSuccess(logContext, result.ResolvedEntity)
            Return result
        ElseIf prefix.Rows.Count > 1 Then
            result.Suggestions = BuildOptions(prefix, entityType, "prefix", 0.92D)
            Call LogAccountResolutionAmbiguous(logContext, entityType, term, "prefix", result.Suggestions)
            Return result
        End If

        Dim contains As DataTable = SearchTree(term, "contains", logContext)
        If contains.Rows.Count = 1 Then
            result.ResolvedEntity = BuildEntity(contains.Rows(0), entityType, "contains")
            Call LogAccountResolutionSuccess(logContext, result.ResolvedEntity)
            Return result
        ElseIf contains.Rows.Count > 1 Then
            ' This branch does not return. Suggestions is now non-empty, so the test below skips
            ' the approximate stage and the method falls through to the final Return with these
            ' suggestions.
            result.Suggestions = BuildOptions(contains, entityType, "contains", 0.8D)
            Call LogAccountResolutionAmbiguous(logContext, entityType, term, "contains", result.Suggestions)
        End If

        If result.Suggestions Is Nothing OrElse result.Suggestions.Count = 0 Then
            Dim approximate As DataTable = SearchApproximateTree(term, logContext)
            ' A single approximate hit is auto-resolved only when its score reaches 0.96. A lone
            ' weaker hit is still offered as a one-item suggestion list.
            If approximate.Rows.Count = 1 AndAlso HasStrongApproximateMatch(approximate.Rows(0)) Then
                result.ResolvedEntity = BuildEntity(approximate.Rows(0), entityType, "approximate")
                Call LogAccountResolutionSuccess(logContext, result.ResolvedEntity)
                Return result
            ElseIf approximate.Rows.Count > 0 Then
                result.Suggestions = BuildOptionsWithScores(approximate, entityType, "approximate")
                Call LogAccountResolutionAmbiguous(logContext, entityType, term, "approximate", result.Suggestions)
                Return result
            End If
        End If

        Return result
    End Function

    Public Shared Function LookupById(treeId As Integer, entityType As String,
                                      Optional logContext As SilaAiLogContext = Nothing) As VelratoEntityRef
        ' IDs are positive; zero or negative returns Nothing without querying.
        If treeId <= 0 Then Return Nothing

        Dim sql As String = "SELECT TOP 1" & vbCrLf &
                            "  TreeID," & vbCrLf &
                            "  TreeName," & vbCrLf &
                            "  TreeNum" & vbCrLf &
                            "FROM TblTree" & vbCrLf &
                            "WHERE " & BuildTreeSoftDeletePredicate("") & vbCrLf &
                            "  " & BuildTreePermissionClause("", logContext) & vbCrLf &
                            "  AND TreeID = @id"

        ' Unlike Resolve's searches, this lookup only applies soft-delete and visibility filters.
        ' A hidden or deleted ID therefore yields Nothing rather than an error.
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(sql,
            New SqlParameter() {
                New SqlParameter("@id", SqlDbType.Int) With {.Value = treeId}
            }, logContext)

        If dt.Rows.Count = 0 Then Return Nothing
        If dt.Rows.Count > 1 Then
            ' Never auto-pick when multiple rows share the same TreeID (e.g. data integrity issue).
            Return Nothing
        End If

        ' The "picked" match mode marks an entity chosen by ID rather than found by text.
        Return BuildEntity(dt.Rows(0), entityType, "picked")
    End Function

    ''' <summary>
    ''' True if at least one live TblTree row has TreeParentID = treeId (ignores subtree depth).
    ''' </summary>
    Public Shared Function HasChildAccounts(treeId As Integer,
                                            Optional logContext As SilaAiLogContext = Nothing) As Boolean
        If treeId <= 0 Then Return False

        ' Only direct children are checked, and no visibility clause is applied. A parent whose
        ' children are all hidden from the user still reports True.
        Dim sql As String = "SELECT TOP 1" & vbCrLf &
                            "  t.TreeID" & vbCrLf &
                            "FROM TblTree t WITH (NOLOCK)" & vbCrLf &
                            "WHERE " & BuildTreeSoftDeletePredicate("t") & vbCrLf &
                            "  AND t.TreeParentID = @tree_id"

        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(sql,
            New SqlParameter() {
                New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}
            }, logContext)

        Return dt IsNot Nothing AndAlso dt.Rows.Count > 0
    End Function

    ''' <summary>
    ''' برای اشاره به حساب والد: فرزندان نهایی (بدون نوده) در همان زیرشاخه را پیشنهاد می‌دهد.
    ''' </summary>
    Public Shared Function BuildLeafChildAccountSuggestions(parentTreeId As Integer,
                                                            Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)
        If parentTreeId <= 0 Then Return options

        ' The anchor takes live direct children; the recursive part walks down through live nodes
        ' only, so a deleted node cuts off its whole subtree.
        Dim sql As String = ";WITH Descendants AS (" & vbCrLf &
                            "  SELECT" & vbCrLf &
                            "    t.TreeID," & vbCrLf &
                            "    t.TreeName," & vbCrLf &
                            "    t.TreeNum," & vbCrLf &
                            "    t.TreeParentID," & vbCrLf &
                            "    t.HideTree" & vbCrLf &
                            "  FROM TblTree t WITH (NOLOCK)" & vbCrLf &
                            "  WHERE " & BuildTreeSoftDeletePredicate("t") & vbCrLf &
                            "    AND t.TreeParentID = @parent_tree_id" & vbCrLf &
                            "  UNION ALL" & vbCrLf &
                            "  SELECT" & vbCrLf &
                            "    c.TreeID," & vbCrLf &
                            "    c.TreeName," & vbCrLf &
                            "    c.TreeNum," & vbCrLf &
                            "    c.TreeParentID," & vbCrLf &
                            "    c.HideTree" & vbCrLf &
                            "  FROM TblTree c WITH (NOLOCK)" & vbCrLf &
                            "  INNER JOIN Descendants d ON d.TreeID = c.TreeParentID" & vbCrLf &
                            "  WHERE " & BuildTreeSoftDeletePredicate("c") & vbCrLf &
                            ")" & vbCrLf &
                            "SELECT TOP 20" & vbCrLf &
                            "  d.TreeID," & vbCrLf &
                            "  ISNULL(d.TreeName, N'') AS TreeName," & vbCrLf &
                            "  ISNULL(d.TreeNum, N'') AS TreeNum" & vbCrLf &
                            "FROM Descendants d" & vbCrLf &
                            "WHERE 1 = 1" & vbCrLf &
                            "  " & BuildTreePermissionClause("d", logContext) & vbCrLf &
                            "  AND NOT EXISTS (" & vbCrLf &
                            "      SELECT 1" & vbCrLf &
                            "      FROM TblTree ch WITH (NOLOCK)" & vbCrLf &
                            "      WHERE " & BuildTreeSoftDeletePredicate("ch") & vbCrLf &
                            "        AND ch.TreeParentID = d.TreeID" & vbCrLf &
                            "  )" & vbCrLf &
                            "ORDER BY ISNULL(d.TreeNum, N''), ISNULL(d.TreeName, N'')" & vbCrLf &
                            "OPTION (MAXRECURSION 32)"

        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(sql,
            New SqlParameter() {
                New SqlParameter("@parent_tree_id", SqlDbType.Int) With {.Value = parentTreeId}
            }, logContext)

        If dt Is Nothing Then Return options

        ' The entity type is fixed to "account" and every option gets the same 0.95 score,
        ' whatever the caller resolves.
        For Each row As DataRow In dt.Rows
            Dim tid As Integer = Convert.ToInt32(row("TreeID"))
            Dim nm As String = OneLine(Convert.ToString(row("TreeName")))
            Dim nu As String = Convert.ToString(row("TreeNum")).Trim()
            If tid > 0 Then
                options.Add(New VelratoSuggestionOption() With {
                    .EntityType = "account",
                    .EntityId = tid,
                    .Label = nm,
                    .SecondaryLabel = nu,
                    .Score = 0.95D,
                    .MatchMode = "child_leaf"
                })
            End If
        Next

        Return options
    End Function

    Private Shared Function SearchTree(term As String, mode As String,
                                       Optional logContext As SilaAiLogContext = Nothing) As DataTable
        ' Both the column and the parameter pass through the same SQL normalisation, so whitespace
        ' and character differences are removed on both sides before comparing. TreeNum is
        ' compared raw, as text, with @term.
        Dim nameExpr As String = SqlNameExpr("TreeName")
        Dim termExpr As String = SqlNameExpr("@term")
        Dim predicate As String = ""

        Select Case mode
            Case "exact"
                ' Exact mode also matches the account code, so typing a code like "1101" resolves
                ' through this stage.
                predicate = "(" & nameExpr & " = " & termExpr & " OR CONVERT(NVARCHAR(100), TreeNum) = @term)"
            Case "prefix"
                predicate = "(" & nameExpr & " LIKE " & termExpr & " + N'%' OR CONVERT(NVARCHAR(100), TreeNum) LIKE @term + N'%')"
            Case Else
                predicate = "(" & nameExpr & " LIKE N'%' + " & termExpr & " + N'%' OR CONVERT(NVARCHAR(100), TreeNum) LIKE N'%' + @term + N'%')"
        End Select

        Dim sql As String = "SELECT TOP 20" & vbCrLf &
                            "  TreeID," & vbCrLf &
                            "  TreeName," & vbCrLf &
                            "  TreeNum" & vbCrLf &
                            "FROM TblTree" & vbCrLf &
                            "WHERE " & BuildTreeSoftDeletePredicate("") & vbCrLf &
                            "  " & BuildTreePermissionClause("", logContext) & vbCrLf &
                            "  AND " & predicate & vbCrLf &
                            "ORDER BY TreeName"

        ' Digits are converted to Western form before binding, so a term written with other digit
        ' forms can still match TreeNum text.
        Return SilaSqlExecutor.ExecuteLookup(sql,
            New SqlParameter() {
                New SqlParameter("@term", SqlDbType.NVarChar, 300) With {
                    .Value = VelratoCanonicalTerms.NormalizeDigitsToWestern(term)
                }
            }, logContext)
    End Function

    Private Shared Function SearchApproximateTree(term As String,
                                                  Optional logContext As SilaAiLogContext = Nothing) As DataTable
        ' Only the first 500 named rows, ordered by TreeName, are scored. An account beyond that
        ' slice cannot be found approximately.
        Dim sql As String = "SELECT TOP 500" & vbCrLf &
                            "  TreeID," & vbCrLf &
                            "  TreeName," & vbCrLf &
                            "  TreeNum" & vbCrLf &
                            "FROM TblTree" & vbCrLf &
                            "WHERE " & BuildTreeSoftDeletePredicate("") & vbCrLf &
                            "  " & BuildTreePermissionClause("", logContext) & vbCrLf &
                            "  AND ISNULL(TreeName, N'') <> N''" & vbCrLf &
                            "ORDER BY TreeName"

        Dim candidates As DataTable = SilaSqlExecutor.ExecuteLookup(sql,
            New SqlParameter() {}, logContext)

        ' Results go into a new table with a typed MatchScore column; HasStrongApproximateMatch
        ' and BuildOptionsWithScores read that column.
        Dim scoredResults As New DataTable()
        scoredResults.Columns.Add("TreeID", GetType(Integer))
        scoredResults.Columns.Add("TreeName", GetType(String))
        scoredResults.Columns.Add("TreeNum", GetType(String))
        scoredResults.Columns.Add("MatchScore", GetType(Decimal))

        Dim normalizedTerm As String = NormalizeTreeSearchText(term)
        ' The candidate query has already run at this point; an empty normalised term just returns
        ' the empty typed table.
        If normalizedTerm = "" Then Return scoredResults

        For Each row As DataRow In candidates.Rows
            Dim name As String = OneLine(Convert.ToString(row("TreeName")))
            Dim code As String = Convert.ToString(row("TreeNum")).Trim()
            Dim normalizedName As String = NormalizeTreeSearchText(name)
            Dim normalizedCode As String = NormalizeTreeSearchText(code)

            ' The score is the best of several measures, each in 0..1.
            ' CharacterSimilarity("petty", "pety") is 1 - 1/5 = 0.8.
            Dim score As Decimal = Math.Max(
                VelratoCanonicalTerms.SimilarityScore(normalizedTerm, normalizedName),
                CharacterSimilarity(normalizedTerm, normalizedName))

            ' A shared word counts at most as much as a substring match. For example, "petty cash"
            ' against "cash box" matches on "cash" and is offered, but stays below the 0.96
            ' auto-pick bar.
            score = Math.Max(score, Math.Min(0.9D, BestTokenSimilarity(normalizedTerm, normalizedName)))

            ' An exact code match scores 1.0, which clears the 0.96 auto-pick bar in
            ' HasStrongApproximateMatch.
            If normalizedCode <> "" Then
                score = Math.Max(score, VelratoCanonicalTerms.SimilarityScore(normalizedTerm, normalizedCode))
                If normalizedCode = normalizedTerm Then
                    score = Math.Max(score, 1D)
                End If
            End If

            ' Containment in either direction scores 0.9. This is enough to be offered but never
            ' enough to auto-pick by itself.
            If normalizedName.Contains(normalizedTerm) OrElse normalizedTerm.Contains(normalizedName) Then
                score = Math.Max(score, 0.9D)
            End If

            ' Rows below 0.68 are dropped. "kitten" vs "sitting" gives 1 - 3/7 ≈ 0.57 and is
            ' excluded.
            If score >= 0.68D Then
                scoredResults.Rows.Add(Convert.ToInt32(row("TreeID")), name, code, score)
            End If
        Next

        Dim sortedView As DataView = scoredResults.DefaultView
        sortedView.Sort = "MatchScore DESC, TreeName ASC"

        ' Clone copies only the schema, so the top 20 rows in sorted order can be imported into an
        ' empty table.
        Dim topResults As DataTable = scoredResults.Clone()
        Dim importedCount As Integer = 0
        For Each rowView As DataRowView In sortedView
            topResults.ImportRow(rowView.Row)
            importedCount += 1
            If importedCount >= 20 Then Exit For
        Next

        Return topResults
    End Function

    Public Shared Function OneLine(value As String) As String
        ' Line breaks, tabs and non-breaking spaces become spaces, and whitespace runs collapse to
        ' one space. For example, "A\r\n  B " becomes "A B".
        Return Regex.Replace(If(value, "").Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ").Replace(ChrW(160), " "), "\s+", " ").Trim()
    End Function

    Public Shared Function CleanNameTerm(value As String) As String
        Dim cleaned As String = OneLine(value)
        ' Strips any trailing run of dot sequences, an ellipsis, dashes, tatweel or comma-like
        ' punctuation. "Cash box..." becomes "Cash box" and "Bank - ," becomes "Bank".
        cleaned = Regex.Replace(cleaned, "(?:\s*(?:\.{2,}|…|[-–ـ.،,:؛]))+\s*$", "")
        Return cleaned.Trim()
    End Function

    Public Shared Function SqlNameExpr(expression As String) As String
        ' The binary collation makes the REPLACE calls match characters exactly before the shared
        ' normalisation is applied.
        Dim compactExpression As String = VelratoCanonicalTerms.SqlNormExpr("LTRIM(RTRIM(REPLACE(REPLACE(REPLACE(REPLACE(ISNULL(" & expression & ",N'') COLLATE Latin1_General_BIN2,NCHAR(13),N' '),NCHAR(10),N' '),NCHAR(9),N' '),NCHAR(160),N' ')))")
        ' Each REPLACE turns a run of n spaces into ceil(n/2) spaces. Three passes collapse runs
        ' of up to 8 spaces into one (8→4→2→1); a run of 9 ends as 2.
        Return "REPLACE(REPLACE(REPLACE(" & compactExpression & ",N'  ',N' '),N'  ',N' '),N'  ',N' ')"
    End Function

    Public Shared Function ParentNames(treeIds As IEnumerable(Of Integer), Optional logContext As SilaAiLogContext = Nothing) As Dictionary(Of Integer, String)
        Dim result As New Dictionary(Of Integer, String)()
        Dim strIds As New List(Of String)
        If treeIds IsNot Nothing Then
            For Each treeId As Integer In treeIds
                ' Only positive, distinct IDs are kept, formatted invariantly so the IN list below
                ' contains plain integers.
                If treeId > 0 AndAlso Not strIds.Contains(treeId.ToString(CultureInfo.InvariantCulture)) Then
                    strIds.Add(treeId.ToString(CultureInfo.InvariantCulture))
                End If
                ' At most 30 distinct IDs are looked up; later IDs get no entry.
                If strIds.Count >= 30 Then Exit For
            Next
        End If

        If strIds.Count = 0 Then
            Return result
        End If

        ' No soft-delete or visibility filter is applied, so deleted or hidden parents still
        ' supply names.
        Dim sql As String = "SELECT t.TreeID, ISNULL(p.TreeName, N'') AS ParentName" & vbCrLf &
                            "FROM TblTree t LEFT JOIN TblTree p ON p.TreeID = t.TreeParentID" & vbCrLf &
                            "WHERE t.TreeID IN (" & String.Join(",", strIds.ToArray()) & ")"

        ' Any query failure is swallowed, so callers get whatever entries were added before the
        ' failure, possibly none.
        Try
            Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(sql, New SqlParameter() {}, logContext)
            For Each row As DataRow In dt.Rows
                Dim parentName As String = OneLine(Convert.ToString(row("ParentName")))
                ' IDs with no parent, or a parent with a blank name, are left out of the
                ' dictionary rather than mapped to "".
                If parentName <> "" Then
                    result(Convert.ToInt32(row("TreeID"))) = parentName
                End If
            Next
        Catch
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Name and Text both carry the cleaned TreeName, and Code the trimmed TreeNum. Every entity
    ''' built here is marked Resolved.
    ''' </summary>
    Private Shared Function BuildEntity(row As DataRow, entityType As String, matchMode As String) As VelratoEntityRef
        Return New VelratoEntityRef(entityType) With {
            .Id = Convert.ToInt32(row("TreeID")),
            .Name = OneLine(Convert.ToString(row("TreeName"))),
            .Text = OneLine(Convert.ToString(row("TreeName"))),
            .Code = Convert.ToString(row("TreeNum")).Trim(),
            .MatchMode = matchMode,
            .Resolved = True
        }
    End Function

    ''' <summary>
    ''' Every row gets the same stage score passed in by Resolve.
    ''' </summary>
    Private Shared Function BuildOptions(dt As DataTable, entityType As String, matchMode As String, baseScore As Decimal) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        For Each row As DataRow In dt.Rows
            result.Add(New VelratoSuggestionOption() With {
                .EntityType = entityType,
                .EntityId = Convert.ToInt32(row("TreeID")),
                .Label = OneLine(Convert.ToString(row("TreeName"))),
                .SecondaryLabel = Convert.ToString(row("TreeNum")).Trim(),
                .Score = baseScore,
                .MatchMode = matchMode
            })
        Next
        Return result
    End Function

    Private Shared Function BuildOptionsWithScores(dt As DataTable, entityType As String, matchMode As String) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        For Each row As DataRow In dt.Rows
            ' 0.65 applies only when the table has no MatchScore column. A value that fails to
            ' parse becomes 0 and is then raised to 0.35.
            Dim score As Decimal = 0.65D
            If dt.Columns.Contains("MatchScore") Then
                Decimal.TryParse(Convert.ToString(row("MatchScore")), score)
            End If

            result.Add(New VelratoSuggestionOption() With {
                .EntityType = entityType,
                .EntityId = Convert.ToInt32(row("TreeID")),
                .Label = OneLine(Convert.ToString(row("TreeName"))),
                .SecondaryLabel = Convert.ToString(row("TreeNum")).Trim(),
                .Score = Math.Min(0.95D, Math.Max(0.35D, score)),
                .MatchMode = matchMode
            })
        Next
        Return result
    End Function

    Private Shared Function HasStrongApproximateMatch(row As DataRow) As Boolean
        ' Only tables produced by SearchApproximateTree carry MatchScore; any other row is never
        ' strong.
        If row Is Nothing OrElse Not row.Table.Columns.Contains("MatchScore") Then Return False

        Dim score As Decimal = 0D
        Decimal.TryParse(Convert.ToString(row("MatchScore")), score)

        ' اگر امتیاز بالای 0.96 باشد، نتیجه قطعی است
        Return score >= 0.96D
    End Function
    ''' <summary>
    ''' Arabic-script normalisation and Western digits come first, then trimming and invariant
    ''' lower-casing. Both sides of every approximate comparison pass through this.
    ''' </summary>
    Private Shared Function NormalizeTreeSearchText(value As String) As String
        Return VelratoCanonicalTerms.NormalizeDigitsToWestern(
            VelratoCanonicalTerms.NormalizeArabic(If(value, "")
                )).Trim().ToLowerInvariant()
    End Function

    ''' <summary>
    ''' Each word of the term is compared with each word of the name, and the best pair wins. "petty
    ''' cash" vs "cash box" scores 1.0 on "cash" before the 0.9 cap applied by the caller.
    ''' </summary>
    Private Shared Function BestTokenSimilarity(leftText As String, rightText As String) As Decimal
        Dim bestScore As Decimal = 0D
        For Each leftToken As String In (If(leftText, "")).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            For Each rightToken As String In (If(rightText, "")).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                bestScore = Math.Max(bestScore, CharacterSimilarity(leftToken, rightToken))
            Next
        Next
        Return bestScore
    End Function

    ''' <summary>
    ''' Returns 1 minus the edit distance divided by the longer length, so 0 means nothing in common
    ''' and 1 means identical after trimming.
    ''' </summary>
    Private Shared Function CharacterSimilarity(leftText As String, rightText As String) As Decimal
        Dim leftValue As String = If(leftText, "").Trim()
        Dim rightValue As String = If(rightText, "").Trim()
        If leftValue = "" OrElse rightValue = "" Then Return 0D
        If leftValue = rightValue Then Return 1D
        Dim maxLength As Integer = Math.Max(leftValue.Length, rightValue.Length)
        If maxLength <= 0 Then Return 0D
        Dim distance As Integer = LevenshteinDistance(leftValue, rightValue)
        Dim score As Decimal = 1D - (CDec(distance) / CDec(maxLength))
        ' The distance never exceeds the longer length, so the score stays in 0..1; this guard
        ' keeps that range explicit.
        If score < 0D Then Return 0D
        Return score
    End Function

    ''' <summary>
    ''' This is the standard edit-distance table; VB array bounds are inclusive, so the matrix is
    ''' (n+1)×(m+1), with row 0 and column 0 holding insert and delete costs.
    ''' </summary>
    Private Shared Function LevenshteinDistance(leftValue As String, rightValue As String) As Integer
        Dim leftLength As Integer = leftValue.Length
        Dim rightLength As Integer = rightValue.Length
        Dim matrix(leftLength, rightLength) As Integer

        For i As Integer = 0 To leftLength
            matrix(i, 0) = i
        Next

        For j As Integer = 0 To rightLength
            matrix(0, j) = j
        Next

        For i As Integer = 1 To leftLength
            For j As Integer = 1 To rightLength
                Dim substitutionCost As Integer = If(leftValue(i - 1) = rightValue(j - 1), 0, 1)
                ' Each cell takes the cheapest of delete, insert or substitute. "cash" vs "cahs"
                ' costs 2 substitutions.
                matrix(i, j) = Math.Min(Math.Min(matrix(i - 1, j) + 1, matrix(i, j - 1) + 1),
                                        matrix(i - 1, j - 1) + substitutionCost)
            Next
        Next

        Return matrix(leftLength, rightLength)
    End Function

    ''' <summary>
    ''' The returned text is placed right after WHERE or AND, so it must be a complete predicate. An
    ''' empty alias is used for unaliased queries.
    ''' </summary>
    Private Shared Function BuildTreeSoftDeletePredicate(aliasName As String) As String
        Return SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", aliasName, "Del")
    End Function

    ''' <summary>
    ''' Returns either "" or text beginning with "AND ", so it must follow an existing predicate.
    ''' The leaf query uses "WHERE 1 = 1" for that reason.
    ''' </summary>
    Private Shared Function BuildTreePermissionClause(aliasName As String, logContext As SilaAiLogContext) As String
        Dim visibilityCondition As String = SilaPermissionService.BuildCurrentTreeVisibilityCondition(aliasName, logContext)
        If String.IsNullOrWhiteSpace(visibilityCondition) Then
            Return ""
        End If
        Return "AND " & visibilityCondition
    End Function

    ''' <summary>
    ''' "account" and "tree" are treated alike, with case and surrounding spaces ignored.
    ''' </summary>
    Private Shared Function IsAccountEntityType(entityType As String) As Boolean
        Dim normalizedEntityType As String = (If(entityType, "")).Trim().ToLowerInvariant()
        Return normalizedEntityType = "account" OrElse normalizedEntityType = "tree"
    End Function

    Private Shared Sub LogAccountResolutionSuccess(logContext As SilaAiLogContext, entityRef As VelratoEntityRef)
        If logContext IsNot Nothing AndAlso entityRef IsNot Nothing AndAlso IsAccountEntityType(entityRef.EntityType) Then
            If (If(entityRef.MatchMode, "")).Trim().ToLowerInvariant() = "exact" Then
            End If
        End If
    End Sub

    Private Shared Sub LogAccountResolutionAmbiguous(logContext As SilaAiLogContext, entityType As String, sourceText As String, matchMode As String, options As List(Of VelratoSuggestionOption))
        If logContext IsNot Nothing Then
            Call IsAccountEntityType(entityType)
        End If
    End Sub

End Class
