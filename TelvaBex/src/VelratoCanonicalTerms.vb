' Normalizes Arabic text for matching and uses it to resolve a free-text cost-centre reference to
' a row of TblTreeCost. VelratoCanonicalTerms holds stateless shared helpers, and its matching,
' number, label and similarity helpers pass their input through NormalizeArabic first, so spelling
' variants, marks and digit styles compare equal. VelratoCostCenterResolver queries TblTreeCost
' with SQL-side scoring and passes the rows through the permission filter. When nothing is left,
' it falls back to an in-memory fuzzy search. It then returns either one resolved entity or a list
' of scored suggestions, and neither class keeps state.
Imports System.Text.RegularExpressions

''' <summary>
''' ثوابت مركزية صغيرة للمصطلحات الاصطلاحية والتطبيع اللفظي.
''' </summary>
Partial Public NotInheritable Class VelratoCanonicalTerms
    ''' <summary>
    ''' Cost, cost-price and inventory-value phrases with their spelling variants; ContainsAny
    ''' normalizes both sides, so these also match text written with other alef or taa forms.
    ''' </summary>
    Private Shared ReadOnly CostTerms() As String = {"تكلفة", "تكلفه", "كلفة", "كلفه", "سعر التكلفة", "سعر التكلفه", "قيمة المخزون", "قيمه المخزون"}
    ''' <summary>
    ''' Arabic number words from zero to twenty with spelling variants, keyed case-insensitively.
    ''' TryExtractLeadingNumber looks these up after NormalizeArabic, so only entries already in
    ''' normalized spelling (bare alef, final ه) can be hit.
    ''' </summary>
    Private Shared ReadOnly NumberWordMap As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase) From {
        {"صفر", 0D},
        {"واحد", 1D},
        {"واحدة", 1D},
        {"واحده", 1D},
        {"اثنين", 2D},
        {"اثنان", 2D},
        {"اثنتين", 2D},
        {"اثنتان", 2D},
        {"ثلاثة", 3D},
        {"ثلاثه", 3D},
        {"أربعة", 4D},
        {"اربعة", 4D},
        {"اربعه", 4D},
        {"خمسة", 5D},
        {"خمسه", 5D},
        {"ستة", 6D},
        {"سته", 6D},
        {"سبعة", 7D},
        {"سبعه", 7D},
        {"ثمانية", 8D},
        {"ثمانيه", 8D},
        {"تسعة", 9D},
        {"تسعه", 9D},
        {"عشرة", 10D},
        {"عشره", 10D},
        {"أحد عشر", 11D},
        {"احد عشر", 11D},
        {"اثنا عشر", 12D},
        {"اثني عشر", 12D},
        {"ثلاثة عشر", 13D},
        {"ثلاثه عشر", 13D},
        {"أربعة عشر", 14D},
        {"اربعة عشر", 14D},
        {"اربعه عشر", 14D},
        {"خمسة عشر", 15D},
        {"خمسه عشر", 15D},
        {"ستة عشر", 16D},
        {"سته عشر", 16D},
        {"سبعة عشر", 17D},
        {"سبعه عشر", 17D},
        {"ثمانية عشر", 18D},
        {"ثمانيه عشر", 18D},
        {"تسعة عشر", 19D},
        {"تسعه عشر", 19D},
        {"عشرون", 20D}
    }
    ''' <summary>
    ''' Character pairs that SqlNormExpr applies in order, each as one nested REPLACE. They cover
    ''' alef, taa marbuta, yaa and waw seats and Arabic-Indic digits, a subset of what
    ''' NormalizeArabic folds.
    ''' </summary>
    Private Shared ReadOnly SqlNormPairs(,) As String = {
        {"أ", "ا"}, {"إ", "ا"}, {"آ", "ا"},
        {"ة", "ه"},
        {"ى", "ي"}, {"ئ", "ي"},
        {"ؤ", "و"},
        {"٠", "0"}, {"١", "1"}, {"٢", "2"}, {"٣", "3"}, {"٤", "4"},
        {"٥", "5"}, {"٦", "6"}, {"٧", "7"}, {"٨", "8"}, {"٩", "9"}
    }

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function NormalizeArabic(ByVal text As String) As String
        Dim clean As String = If(text, "")
        If clean = "" Then Return ""
        ' Diacritics and Quranic marks are stripped before the letter folds below, so a letter
        ' carrying a mark still maps to its bare form.
        clean = Regex.Replace(clean, "[\u064B-\u065F\u0670\u06D6-\u06ED]", "")
        clean = clean.Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا").Replace("ٱ", "ا")
        clean = clean.Replace("ى", "ي").Replace("ی", "ي").Replace("ۍ", "ي")
        clean = clean.Replace("ة", "ه").Replace("ۀ", "ه").Replace("ہ", "ه")
        clean = clean.Replace("ؤ", "و").Replace("ئ", "ي")
        clean = clean.Replace("ک", "ك").Replace("ڤ", "ف").Replace("پ", "ب").Replace("چ", "ج").Replace("گ", "ك")
        clean = clean.Replace("ـ", "")
        ' Non-breaking spaces, tabs and line breaks become ordinary spaces here so the final \s+
        ' collapse turns the text into one line.
        clean = clean.Replace(ChrW(160), " ")
        clean = clean.Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        ' Zero-width and bidi control characters are removed before whitespace is collapsed, so a
        ' control character between two spaces does not leave a double space.
        clean = Regex.Replace(clean, "[\u200B-\u200F\u202A-\u202E\u2066-\u2069]", "")
        clean = NormalizeDigitsToWestern(clean)
        clean = Regex.Replace(clean, "\s+", " ").Trim()
        Return clean
    End Function

    Public Shared Function SqlNormExpr(ByVal expression As String) As String
        ' Builds a T-SQL expression that mirrors part of NormalizeArabic on a column. Null becomes
        ' an empty string, and the tatweel is removed under a binary collation so only that exact
        ' code point is dropped. The text is then collated back to the database default for the
        ' remaining REPLACEs. For 17 pairs the result has 18 nested REPLACE calls around the
        ' expression.
        Dim result As String = "REPLACE(ISNULL(" & expression & ",N'') COLLATE Latin1_General_BIN2,N'ـ',N'') COLLATE DATABASE_DEFAULT"
        For index As Integer = 0 To SqlNormPairs.GetLength(0) - 1
            result = "REPLACE(" & result & ",N'" & SqlNormPairs(index, 0) & "',N'" & SqlNormPairs(index, 1) & "')"
        Next
        Return result
    End Function

    ''' <summary>
    ''' Maps only the ten Arabic-Indic digits (U+0660 to U+0669) to ASCII digits and leaves every
    ''' other character as it is. Null or empty input gives an empty string.
    ''' </summary>
    Public Shared Function NormalizeDigitsToWestern(ByVal text As String) As String
        Dim clean As String = If(text, "")
        If clean = "" Then Return ""
        Return clean.Replace("٠", "0").Replace("١", "1").Replace("٢", "2").Replace("٣", "3").Replace("٤", "4").Replace("٥", "5").Replace("٦", "6").Replace("٧", "7").Replace("٨", "8").Replace("٩", "9")
    End Function

    Public Shared Function ContainsAny(ByVal source As String, ByVal ParamArray keywords As String()) As Boolean
        ' Forwards the ParamArray to the IEnumerable overload so both forms share one
        ' implementation.
        Return ContainsAny(source, DirectCast(keywords, IEnumerable(Of String)))
    End Function

    Public Shared Function ContainsAny(ByVal source As String, ByVal keywords As IEnumerable(Of String)) As Boolean
        ' Source and keywords are both normalized and lowercased, so the test ignores case, letter
        ' variants and digit style. A null or empty source is never a match.
        Dim cleanSource As String = NormalizeArabic(source).ToLowerInvariant()
        If cleanSource = "" OrElse keywords Is Nothing Then Return False
        For Each keyword In keywords
            Dim cleanKeyword As String = NormalizeArabic(keyword).ToLowerInvariant()
            ' A keyword that normalizes to empty is skipped, because an empty string would
            ' otherwise be contained in every source.
            If cleanKeyword = "" Then Continue For
            If cleanSource.Contains(cleanKeyword) Then Return True
        Next
        Return False
    End Function

    Public Shared Function IsExplicitCostRequest(ByVal text As String) As Boolean
        Return ContainsAny(text, CostTerms)
    End Function

    ''' <summary>
    ''' Returns the text that follows the earliest keyword found in the input. The text is cut off
    ''' before any trailing range or period clause.
    ''' </summary>
    Public Shared Function ExtractTextAfterKeywords(ByVal text As String, ByVal keywords As IEnumerable(Of String)) As String
        Dim cleanText As String = (If(text, "")).Trim()
        If cleanText = "" OrElse keywords Is Nothing Then Return ""
        Dim bestValue As String = ""
        Dim bestIndex As Integer = Integer.MaxValue
        For Each keyword In keywords
            ' First tries an exact, case-insensitive match on the raw text so the returned value
            ' keeps the user's original spelling.
            Dim index As Integer = cleanText.IndexOf(keyword, StringComparison.OrdinalIgnoreCase)
            Dim sourceText As String = cleanText
            Dim keywordLength As Integer = keyword.Length
            ' Falls back to searching the normalized text. In that case the value is sliced from
            ' the normalized string, so the result comes back normalized.
            If index < 0 Then
                Dim cleanSource As String = NormalizeArabic(cleanText).ToLowerInvariant()
                Dim cleanKeyword As String = NormalizeArabic(keyword).ToLowerInvariant()
                index = cleanSource.IndexOf(cleanKeyword, StringComparison.OrdinalIgnoreCase)
                sourceText = NormalizeArabic(cleanText)
                keywordLength = cleanKeyword.Length
            End If
            ' Keeps only the earliest occurrence across all keywords. On an equal index the
            ' keyword listed first wins, because `>=` skips later ties.
            If index < 0 OrElse index >= bestIndex Then Continue For
            Dim startIndex As Integer = Math.Min(sourceText.Length, index + keywordLength)
            ' Strips leading separators (colon, Arabic comma, hyphen) that often sit between the
            ' keyword and the value, then collapses internal whitespace.
            bestValue = Regex.Replace(sourceText.Substring(startIndex).Trim().TrimStart(":"c, "،"c, "-"c), "\s+", " ").Trim()
            bestIndex = index
        Next

        If bestValue = "" Then Return ""
        ' Drops a trailing clause that starts with a range or period word such as from, to,
        ' during, this month, today, yesterday or this year, so only the entity text remains.
        bestValue = Regex.Replace(bestValue, "\s+(من|الى|إلى|خلال|هذا الشهر|هذا الاسبوع|هذا الأسبوع|اليوم|امس|أمس|هذا العام)\b.*$", "", RegexOptions.IgnoreCase)
        Return bestValue.Trim()
    End Function

    Public Shared Function CompactSingleLine(ByVal text As String) As String
        Dim clean As String = NormalizeArabic(If(text, ""))
        If clean = "" Then Return ""
        clean = Regex.Replace(clean, "\s+", " ").Trim()
        Return clean
    End Function

    ''' <summary>
    ''' Escapes LIKE wildcards by wrapping them in brackets and doubles single quotes. "[" is
    ''' replaced first so the brackets added for % and _ are not escaped again: "50%_x" becomes
    ''' "50[%][_]x".
    ''' </summary>
    Public Shared Function EscapeSqlLikeValue(ByVal value As String) As String
        Return (If(value, "")).Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Reads a number at the start of the text, either as digits (Arabic-Indic digits are converted
    ''' first) or as a number word. It returns False with value 0 when neither is found.
    ''' </summary>
    Public Shared Function TryExtractLeadingNumber(ByVal text As String, ByRef value As Decimal) As Boolean
        value = 0D
        Dim clean As String = NormalizeArabic(If(text, "")).Trim()
        If clean = "" Then Return False

        ' Matches only an optional minus, digits and an optional decimal part at the very start.
        ' "-3 items" yields -3 and "12.5 kg" yields 12.5.
        Dim match As Match = Regex.Match(clean, "^-?\d+(?:\.\d+)?", RegexOptions.CultureInvariant)
        If match.Success Then
            Return Decimal.TryParse(match.Value, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, value)
        End If

        Dim normalizedQuestion As String = clean
        Dim tokens() As String = normalizedQuestion.Split(" "c)
        ' Tries the first three, then two, then one token, so a compound word such as the
        ' two-token form of thirteen wins over its first token alone (three).
        For tokenCount As Integer = Math.Min(3, tokens.Length) To 1 Step -1
            Dim candidate As String = String.Join(" ", tokens.Take(tokenCount).ToArray()).Trim()
            If candidate = "" Then Continue For
            If NumberWordMap.ContainsKey(candidate) Then
                value = NumberWordMap(candidate)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Shortens normalized text to at most maxLength characters, ending with an ellipsis. With
    ''' maxLength 10, a 15-character label becomes 9 characters plus "…". Text of four characters or
    ''' fewer is never cut, whatever maxLength is.
    ''' </summary>
    Public Shared Function ShortLabel(ByVal value As String, ByVal maxLength As Integer) As String
        Dim clean As String = CompactSingleLine(value)
        If clean.Length <= Math.Max(4, maxLength) Then Return clean
        Return clean.Substring(0, Math.Max(1, maxLength - 1)).TrimEnd() & "…"
    End Function

    ''' <summary>
    ''' Scores two texts from 0 to 1. Equal normalized text scores 1 and a prefix in either
    ''' direction scores 0.95. Otherwise the score is the Jaccard ratio of space-separated tokens:
    ''' "a b c" against "b c d" shares 2 of 4 distinct tokens, giving 0.5.
    ''' </summary>
    Public Shared Function SimilarityScore(ByVal leftText As String, ByVal rightText As String) As Decimal
        Dim leftValue As String = NormalizeArabic(leftText).ToLowerInvariant()
        Dim rightValue As String = NormalizeArabic(rightText).ToLowerInvariant()
        If leftValue = "" OrElse rightValue = "" Then Return 0D
        If leftValue = rightValue Then Return 1D
        If leftValue.StartsWith(rightValue, StringComparison.OrdinalIgnoreCase) OrElse rightValue.StartsWith(leftValue, StringComparison.OrdinalIgnoreCase) Then
            Return 0.95D
        End If

        Dim leftTokens As New HashSet(Of String)(leftValue.Split(" "c), StringComparer.OrdinalIgnoreCase)
        Dim rightTokens As New HashSet(Of String)(rightValue.Split(" "c), StringComparer.OrdinalIgnoreCase)
        ' Empty tokens from consecutive spaces are removed so they do not count as a shared token.
        leftTokens.Remove("")
        rightTokens.Remove("")
        If leftTokens.Count = 0 OrElse rightTokens.Count = 0 Then Return 0D

        Dim intersectionCount As Integer = leftTokens.Intersect(rightTokens).Count()
        Dim unionCount As Integer = leftTokens.Union(rightTokens).Count()
        If unionCount <= 0 Then Return 0D
        Return CDec(intersectionCount) / CDec(unionCount)
    End Function
End Class

''' <summary>
''' محلل مراكز التكلفة يعتمد على TblTreeCost.
''' </summary>
Public NotInheritable Class VelratoCostCenterResolver
    ''' <summary>
    ''' Private constructor: the resolver exposes only Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Resolves a cost-centre reference by its Text, or by its Name when Text is empty. A blank
    ''' search text returns a result with neither an entity nor suggestions.
    ''' </summary>
    Public Shared Function Resolve(ByVal costCenterRef As VelratoEntityRef, Optional ByVal logContext As SilaAiLogContext = Nothing) As SilaEntityResolutionResult
        Dim searchText As String = ""
        If costCenterRef IsNot Nothing Then
            searchText = If(costCenterRef.Text, "")
            If searchText = "" Then searchText = If(costCenterRef.Name, "")
        End If

        Dim result As New SilaEntityResolutionResult("cost_center", searchText)
        If String.IsNullOrWhiteSpace(searchText) Then Return result

        ' Scores each match in SQL: exact name or number 1.0, name prefix 0.95, name contains
        ' 0.75, number contains 0.70. Rows come back best score first, at most 20, and deleted or
        ' hidden cost centres are excluded.
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT TOP 20" & vbCr & vbLf &
                      "  TreeCostID," & vbCr & vbLf &
                      "  TreeCostName," & vbCr & vbLf &
                      "  TreeCostNo," & vbCr & vbLf &
                      "  CASE" & vbCr & vbLf &
                      "    WHEN TreeCostName = @term THEN 1.0" & vbCr & vbLf &
                      "    WHEN TreeCostNo = @term THEN 1.0" & vbCr & vbLf &
                      "    WHEN TreeCostName LIKE @term + N'%' THEN 0.95" & vbCr & vbLf &
                      "    WHEN TreeCostName LIKE N'%' + @term + N'%' THEN 0.75" & vbCr & vbLf &
                      "    WHEN TreeCostNo LIKE N'%' + @term + N'%' THEN 0.70" & vbCr & vbLf &
                      "    ELSE 0.25" & vbCr & vbLf &
                      "  END AS MatchScore" & vbCr & vbLf &
                      "FROM TblTreeCost" & vbCr & vbLf &
                      "WHERE ISNULL(Del, 0) <> 1" & vbCr & vbLf &
                      "  AND ISNULL(HideTreeCost, 0) <> 1" & vbCr & vbLf &
                      "  AND (" & vbCr & vbLf &
                      "    TreeCostName LIKE N'%' + @term + N'%'" & vbCr & vbLf &
                      "    OR TreeCostNo LIKE N'%' + @term + N'%'" & vbCr & vbLf &
                      "  )" & vbCr & vbLf &
                      "ORDER BY MatchScore DESC, TreeCostName",
                      New SqlClient.SqlParameter() {
                          New SqlClient.SqlParameter("@term", SqlDbType.NVarChar, 200) With {.Value = searchText.Trim()}
                      },
                      logContext)
        ' Rows the current user may not use are removed before any decision, so neither the
        ' resolved entity nor the suggestions can expose them.
        dt = SilaPermissionService.FilterCostCenterRows(dt, logContext)

        If dt.Rows.Count = 0 Then
            ' When the term matches no row directly, such as a misspelling, the edit-distance
            ' search supplies candidates with its own scores in the same columns.
            dt = SearchApproximateCostCenters(searchText, logContext)
        End If
        If dt.Rows.Count = 0 Then Return result
        ' Resolves directly when only one candidate remains, or when the top row is the only one
        ' scoring 0.95 or more. For example, scores 1.0 and 0.75 resolve as "deterministic", while
        ' a single row at 0.70 resolves as "contains".
        If dt.Rows.Count = 1 OrElse HasOneStrongMatch(dt) Then
            result.ResolvedEntity = BuildEntity(dt.Rows(0), If(Convert.ToDecimal(dt.Rows(0)("MatchScore")) >= 0.95D, "deterministic", "contains"))
            Return result
        End If

        ' Otherwise the choice is ambiguous (for example two rows at 0.95), so up to 20 rows are
        ' returned as suggestions in score order.
        For Each row As DataRow In dt.Rows
            result.Suggestions.Add(BuildSuggestion(row))
            If result.Suggestions.Count >= Math.Max(1, 20) Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Loads one cost centre by id for an explicit pick. A non-positive id, a missing row or a
    ''' failed permission check returns Nothing. This query filters only deleted rows, not hidden
    ''' ones.
    ''' </summary>
    Public Shared Function LookupById(ByVal costCenterId As Integer, Optional ByVal logContext As SilaAiLogContext = Nothing) As VelratoEntityRef
        If costCenterId <= 0 Then Return Nothing
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1" & vbCr & vbLf &
                          "  TreeCostID," & vbCr & vbLf &
                          "  TreeCostName," & vbCr & vbLf &
                          "  TreeCostNo," & vbCr & vbLf &
                          "  CAST(1.0 AS DECIMAL(9,2)) AS MatchScore" & vbCr & vbLf &
                          "FROM TblTreeCost" & vbCr & vbLf &
                          "WHERE TreeCostID = @id" & vbCr & vbLf &
                          "  AND ISNULL(Del, 0) <> 1",
                          New SqlClient.SqlParameter() {
                              New SqlClient.SqlParameter("@id", SqlDbType.Int) With {.Value = costCenterId}
                          },
                          logContext)
        If dt.Rows.Count <> 1 Then Return Nothing
        If Not SilaPermissionService.CanUseCostCenterForCurrentContext(costCenterId, logContext) Then Return Nothing
        Return BuildEntity(dt.Rows(0), "picked")
    End Function

    ''' <summary>
    ''' Loads up to 200 visible, named cost centres and scores them in memory against the term. The
    ''' result has the same columns as Resolve's query, so BuildEntity, BuildSuggestion and
    ''' HasOneStrongMatch work on either table.
    ''' </summary>
    Private Shared Function SearchApproximateCostCenters(ByVal term As String, ByVal logContext As SilaAiLogContext) As DataTable
        Dim allRows As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT TOP 200" & vbCr & vbLf &
                        "  TreeCostID," & vbCr & vbLf &
                        "  TreeCostName," & vbCr & vbLf &
                        "  TreeCostNo" & vbCr & vbLf &
                        "FROM TblTreeCost" & vbCr & vbLf &
                        "WHERE ISNULL(Del, 0) <> 1" & vbCr & vbLf &
                        "  AND ISNULL(HideTreeCost, 0) <> 1" & vbCr & vbLf &
                        "  AND ISNULL(TreeCostName, N'') <> N''" & vbCr & vbLf &
                        "ORDER BY TreeCostName",
                        New SqlClient.SqlParameter() {},
                        logContext)
        allRows = SilaPermissionService.FilterCostCenterRows(allRows, logContext)

        Dim result As New DataTable()
        result.Columns.Add("TreeCostID", GetType(Integer))
        result.Columns.Add("TreeCostName", GetType(String))
        result.Columns.Add("TreeCostNo", GetType(String))
        result.Columns.Add("MatchScore", GetType(Decimal))

        Dim cleanTerm As String = VelratoCanonicalTerms.NormalizeArabic(If(term, "")).ToLowerInvariant()
        ' A term that normalizes to empty, for example one made only of marks, yields an empty
        ' table, and Resolve then returns no match.
        If cleanTerm = "" Then Return result

        For Each row As DataRow In allRows.Rows
            Dim name As String = Convert.ToString(row("TreeCostName")).Trim()
            Dim code As String = Convert.ToString(row("TreeCostNo")).Trim()
            Dim normalizedName As String = VelratoCanonicalTerms.NormalizeArabic(name).ToLowerInvariant()
            Dim normalizedCode As String = VelratoCanonicalTerms.NormalizeArabic(code).ToLowerInvariant()

            ' Takes the best of whole-text similarity against name and code and per-token edit
            ' similarity against the name. For "markting" against "marketing dept", the token pair
            ' differs by one edit of nine letters, giving about 0.89.
            Dim score As Decimal = Math.Max(VelratoCanonicalTerms.SimilarityScore(cleanTerm, normalizedName),
                                            VelratoCanonicalTerms.SimilarityScore(cleanTerm, normalizedCode))
            score = Math.Max(score, BestTokenSimilarity(cleanTerm, normalizedName))

            ' A row is kept at a score of 0.55 or more, or when either normalized string contains
            ' the other, even if its score is lower.
            If score >= 0.55D OrElse normalizedName.Contains(cleanTerm) OrElse cleanTerm.Contains(normalizedName) Then
                result.Rows.Add(Convert.ToInt32(row("TreeCostID")), name, code, score)
            End If
        Next

        ' Sorting through the DefaultView and importing into a clone keeps the 20 best rows with
        ' the table's schema.
        Dim sorted As DataView = result.DefaultView
        sorted.Sort = "MatchScore DESC, TreeCostName ASC"
        Dim top As DataTable = result.Clone()
        Dim takenCount As Integer = 0
        For Each rowView As DataRowView In sorted
            top.ImportRow(rowView.Row)
            takenCount += 1
            If takenCount >= Math.Max(1, 20) Then Exit For
        Next
        Return top
    End Function

    ''' <summary>
    ''' Builds a resolved entity from a row. Name and Text both get the cost-centre name, and the
    ''' code is left empty when the table has no TreeCostNo column.
    ''' </summary>
    Private Shared Function BuildEntity(ByVal row As DataRow, ByVal matchMode As String) As VelratoEntityRef
        Dim name As String = Convert.ToString(row("TreeCostName")).Trim()
        Dim code As String = If(row.Table.Columns.Contains("TreeCostNo"), Convert.ToString(row("TreeCostNo")).Trim(), "")
        Return New VelratoEntityRef("cost_center") With {
            .Id = Convert.ToInt32(row("TreeCostID")),
            .Name = name,
            .Text = name,
            .Code = code,
            .MatchMode = matchMode,
            .Resolved = True
        }
    End Function

    Private Shared Function BuildSuggestion(ByVal row As DataRow) As VelratoSuggestionOption
        Return New VelratoSuggestionOption() With {
            .EntityType = "cost_center",
            .EntityId = Convert.ToInt32(row("TreeCostID")),
            .Label = Convert.ToString(row("TreeCostName")).Trim(),
            .SecondaryLabel = If(row.Table.Columns.Contains("TreeCostNo"), Convert.ToString(row("TreeCostNo")).Trim(), ""),
            .Score = Convert.ToDecimal(row("MatchScore")),
            .MatchMode = "contains"
        }
    End Function

    ''' <summary>
    ''' True only when the top row scores at least 0.95 and no other row does. The ORDER BY puts the
    ''' best score in row 0.
    ''' </summary>
    Private Shared Function HasOneStrongMatch(ByVal dt As DataTable) As Boolean
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse Not dt.Columns.Contains("MatchScore") Then Return False
        If Convert.ToDecimal(dt.Rows(0)("MatchScore")) < 0.95D Then Return False

        Dim strongCount As Integer = 0
        For Each row As DataRow In dt.Rows
            If Convert.ToDecimal(row("MatchScore")) >= 0.95D Then strongCount += 1
        Next
        Return strongCount = 1
    End Function

    ''' <summary>
    ''' Returns the highest edit similarity over every pair of space-separated tokens, or 0 when
    ''' either side has no tokens.
    ''' </summary>
    Private Shared Function BestTokenSimilarity(ByVal leftText As String, ByVal rightText As String) As Decimal
        Dim best As Decimal = 0D
        For Each leftToken In If(leftText, "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            For Each rightToken In If(rightText, "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                best = Math.Max(best, CharacterSimilarity(leftToken, rightToken))
            Next
        Next
        Return best
    End Function

    ''' <summary>
    ''' Converts edit distance into a 0 to 1 score relative to the longer string: "abc" against
    ''' "abd" is 1 - 1/3 ≈ 0.67. The distance never exceeds the longer length, so the lower clamp
    ''' holds at 0.
    ''' </summary>
    Private Shared Function CharacterSimilarity(ByVal leftText As String, ByVal rightText As String) As Decimal
        Dim leftValue As String = (If(leftText, "")).Trim()
        Dim rightValue As String = (If(rightText, "")).Trim()
        If leftValue = "" OrElse rightValue = "" Then Return 0D
        If leftValue = rightValue Then Return 1D

        Dim maxLength As Integer = Math.Max(leftValue.Length, rightValue.Length)
        If maxLength <= 0 Then Return 0D

        Dim distance As Integer = LevenshteinDistance(leftValue, rightValue)
        Dim score As Decimal = 1D - (CDec(distance) / CDec(maxLength))
        If score < 0D Then Return 0D
        Return score
    End Function

    ''' <summary>
    ''' Computes the classic edit distance with a full (n+1)×(m+1) grid. The first row and column
    ''' hold the cost of inserting or deleting every character, and each cell takes the cheapest of
    ''' delete, insert or substitute. "kitten" against "sitting" gives 3.
    ''' </summary>
    Private Shared Function LevenshteinDistance(ByVal leftValue As String, ByVal rightValue As String) As Integer
        Dim leftLength As Integer = leftValue.Length
        Dim rightLength As Integer = rightValue.Length
        Dim grid(leftLength, rightLength) As Integer

        For i As Integer = 0 To leftLength
            grid(i, 0) = i
        Next
        For j As Integer = 0 To rightLength
            grid(0, j) = j
        Next
        For i As Integer = 1 To leftLength
            For j As Integer = 1 To rightLength
                Dim cost As Integer = If(leftValue(i - 1) = rightValue(j - 1), 0, 1)
                grid(i, j) = Math.Min(
                    Math.Min(grid(i - 1, j) + 1, grid(i, j - 1) + 1),
                    grid(i - 1, j - 1) + cost)
            Next
        Next
        Return grid(leftLength, rightLength)
    End Function
End Class
