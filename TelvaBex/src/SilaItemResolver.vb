' Resolves free item text to one item record, or to a ranked list of candidate items, by trying
' lookups from strictest to loosest and stopping at the first that decides. Resolve runs each step
' in turn: item code and numeric ID, then barcode, alias, exact name, alternate columns, name
' prefix, name substring, and finally a scored token search. Every SQL query adds the soft-delete
' predicate and the standard item filter, so hidden or deleted items never match. Single rows
' become a resolved entity through BuildEntity, while multiple rows become suggestions through
' BuildOptions or BuildOptionsWithScores.
Option Strict On
Option Explicit On

Imports System.Linq
Imports System.Data
Imports System.Data.SqlClient

Public NotInheritable Class SilaItemResolver

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a result that has a ResolvedEntity, or Suggestions, or neither. Blank input returns
    ''' the empty result before any query runs. A stage that finds exactly one row resolves, and a
    ''' stage that finds several returns them as suggestions, so later stages are never reached. For
    ''' example, two items whose names start with the input return as prefix suggestions even if a
    ''' substring search would find more.
    ''' </summary>
    Public Shared Function Resolve(itemRef As VelratoEntityRef, Optional logContext As SilaAiLogContext = Nothing) As SilaEntityResolutionResult
        Dim sourceText As String = GetSourceText(itemRef)
        Dim result As New SilaEntityResolutionResult("item", sourceText)
        Dim normalizedInput As String = If(sourceText, "").Trim()

        If normalizedInput = "" Then
            Return result
        End If

        ' Eastern digits are converted to Western here, so the ID parse and the barcode lookup
        ' accept either script. The code search below still uses the input exactly as typed.
        Dim normalizedDigits As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(normalizedInput).Trim()

        Dim identifierRows As DataTable = SearchByCode(normalizedInput)
        Dim historicalEntityForId As VelratoEntityRef = Nothing
        Dim itemIdNum As Integer = 0
        ' Only a positive whole number is tried as an item ID. Input such as "0" or "12a" never
        ' reaches LookupById.
        If Integer.TryParse(normalizedDigits, itemIdNum) AndAlso itemIdNum > 0 Then
            historicalEntityForId = LookupById(itemIdNum)
        End If
        Dim activeMatchIds As New List(Of Long)()
        For Each identifierRow As DataRow In identifierRows.Rows
            activeMatchIds.Add(Convert.ToInt64(identifierRow("ItemID")))
        Next
        Dim historicalItemId As Long? = Nothing
        If historicalEntityForId IsNot Nothing Then
            historicalItemId = CType(historicalEntityForId.Id.Value, Long?)
        End If
        ' The candidates from the code search and the item whose ID equals the input are passed
        ' together to the decision core. The core decides whether the code match wins, the ID
        ' match wins, or the two collide.
        Dim identifierDecision = VelratoItemIdentifierResolutionCore.Decide(activeMatchIds, historicalItemId)
        Select Case identifierDecision.Status
            Case SilaItemIdentifierResolutionStatus.CodeMatch
                ' If no code row carries the selected ID, no case returns here, and execution
                ' continues to the checks after End Select.
                For Each identifierRow As DataRow In identifierRows.Rows
                    If Convert.ToInt64(identifierRow("ItemID")) = identifierDecision.SelectedItemID.Value Then
                        result.ResolvedEntity = BuildEntity(identifierRow, "item_code_exact")
                        Return result
                    End If
                Next
            Case SilaItemIdentifierResolutionStatus.HistoricalNumberMatch
                If historicalEntityForId IsNot Nothing Then
                    result.ResolvedEntity = historicalEntityForId
                    Return result
                End If
            Case SilaItemIdentifierResolutionStatus.Ambiguous
                ' On a collision, every code match and the item found by ID are all offered at
                ' score 1. AddIdentifierSuggestion skips the ID item when it already appears among
                ' the code rows.
                result.Suggestions = BuildOptions(identifierRows, "identifier_collision", 1D)
                AddIdentifierSuggestion(result.Suggestions, historicalEntityForId)
                Return result
        End Select
        ' Several code rows with no decision made are returned as equal-score suggestions rather
        ' than picking the lowest ItemID.
        If identifierRows.Rows.Count > 1 Then
            result.Suggestions = BuildOptions(identifierRows, "item_code_exact", 1D)
            Return result
        End If
        ' A plain number that matched no code resolves to the item with that ID. Its MatchMode is
        ' "picked", which comes from LookupById.
        If historicalEntityForId IsNot Nothing Then
            result.ResolvedEntity = historicalEntityForId
            Return result
        End If
        If SilaBusinessRules.IsLikelyBarcodeValue(normalizedInput) Then
            ' When the barcode lookup neither resolves nor is ambiguous, the flow falls through to
            ' the alias check.
            Dim barcodeResult = SilaBarcodeResolver.Resolve(normalizedDigits)
            If barcodeResult.IsResolved Then
                result.ResolvedEntity = barcodeResult.ResolvedEntity
                Return result
            End If
            If barcodeResult.IsAmbiguous Then
                result.Suggestions = barcodeResult.Suggestions
                Return result
            End If
        End If
        Dim aliasItemId As Integer = SilaAiItemAliases.Lookup(normalizedInput)
        ' The alias target still goes through LookupById, so an alias pointing at a deleted or
        ' filtered item is ignored, and the name searches continue.
        If aliasItemId > 0 Then
            Dim aliasEntity As VelratoEntityRef = LookupById(aliasItemId)
            If aliasEntity IsNot Nothing Then
                result.ResolvedEntity = aliasEntity
                Return result
            End If
        End If

        Dim exactRows As DataTable = SearchByName(normalizedInput, "exact")
        If exactRows.Rows.Count = 1 Then
            result.ResolvedEntity = BuildEntity(exactRows.Rows(0), "exact")
            Return result
        End If
        If exactRows.Rows.Count > 1 Then
            result.Suggestions = BuildOptions(exactRows, "exact", 1D)
            Return result
        End If

        Dim alternateRows As DataTable = SearchByAlternate(normalizedInput)
        If alternateRows.Rows.Count = 1 Then
            result.ResolvedEntity = BuildEntity(alternateRows.Rows(0), "alternate")
            Return result
        End If
        If alternateRows.Rows.Count > 1 Then
            ' Each name stage sets a fixed suggestion score: exact 1, alternate 0.95, prefix 0.92,
            ' contains 0.82. These scores mirror how strict the stage is.
            result.Suggestions = BuildOptions(alternateRows, "alternate", 0.95D)
            Return result
        End If

        Dim prefixRows As DataTable = SearchByName(normalizedInput, "prefix")
        If prefixRows.Rows.Count = 1 Then
            result.ResolvedEntity = BuildEntity(prefixRows.Rows(0), "prefix")
            Return result
        End If
        If prefixRows.Rows.Count > 1 Then
            result.Suggestions = BuildOptions(prefixRows, "prefix", 0.92D)
            Return result
        End If

        Dim containsRows As DataTable = SearchByName(normalizedInput, "contains")
        If containsRows.Rows.Count = 1 Then
            result.ResolvedEntity = BuildEntity(containsRows.Rows(0), "contains")
            Return result
        End If
        If containsRows.Rows.Count > 1 Then
            result.Suggestions = BuildOptions(containsRows, "contains", 0.82D)
            Return result
        End If

        Dim looseRows As DataTable = SearchByLooseTokens(normalizedInput)
        ' A single loose hit resolves only when its computed score is at least 0.86. A weaker lone
        ' hit is still returned, but only as a suggestion.
        If looseRows.Rows.Count = 1 AndAlso HasStrongLooseMatch(looseRows.Rows(0)) Then
            result.ResolvedEntity = BuildEntity(looseRows.Rows(0), "loose")
            Return result
        End If
        ' The suggestions list may come back empty when every loose row scores below 0.35.
        If looseRows.Rows.Count > 0 Then
            result.Suggestions = BuildOptionsWithScores(looseRows, "loose")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-positive ID, or when the row is missing or removed by the filters.
    ''' TOP 1 limits the rows to zero or one, so the count check only separates found from not
    ''' found.
    ''' </summary>
    Public Shared Function LookupById(itemId As Integer) As VelratoEntityRef
        If itemId <= 0 Then Return Nothing

        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1" & vbLf &
            "  ItemID," & vbLf &
            "  ItemName," & vbLf &
            "  ItemCode" & vbLf &
            "FROM TblItem" & vbLf &
            "WHERE " & SilaBusinessRules.SoftDeletePredicate("", "Del") &
            SilaItemMasterQueryHelper.StandardItemFilter(SilaSqlExecutor.GetConnectionString(), "TblItem") & vbLf &
            "  AND ItemID = @id",
            New SqlParameter() {
                New SqlParameter("@id", SqlDbType.Int) With {.Value = itemId}
            }, Nothing)

        If dt.Rows.Count <> 1 Then Return Nothing
        Return BuildEntity(dt.Rows(0), "picked")
    End Function

    ''' <summary>
    ''' Appends the item found by ID to the collision suggestions unless an option with the same
    ''' EntityId is already present. The options list is modified in place.
    ''' </summary>
    Private Shared Sub AddIdentifierSuggestion(options As List(Of VelratoSuggestionOption), entity As VelratoEntityRef)
        If options Is Nothing OrElse entity Is Nothing Then Return

        For Each existing In options
            If existing.EntityId = entity.Id Then Return
        Next

        options.Add(New VelratoSuggestionOption With {
            .EntityType = "item",
            .EntityId = entity.Id.Value,
            .Label = entity.Name,
            .SecondaryLabel = entity.Id.ToString(),
            .Score = 1D,
            .MatchMode = "historical_item_number_collision"
        })
    End Sub

    ''' <summary>
    ''' Matches ItemCode by exact equality on the raw trimmed input, with no digit or Arabic
    ''' normalization. Results are capped at 20 and ordered by ItemID.
    ''' </summary>
    Private Shared Function SearchByCode(term As String) As DataTable
        Return SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 20 ItemID,ItemName,ItemCode,ItemMelsavel" & vbLf &
            "FROM TblItem" & vbLf &
            "WHERE " & SilaBusinessRules.SoftDeletePredicate("", "Del") &
            SilaItemMasterQueryHelper.StandardItemFilter(SilaSqlExecutor.GetConnectionString(), "TblItem") & vbLf &
            "  AND ItemCode=@item_code" & vbLf &
            "ORDER BY ItemID",
            New SqlParameter() {
                New SqlParameter("@item_code", SqlDbType.NVarChar, 50) With {.Value = term}
            }, Nothing)
    End Function

    ''' <summary>
    ''' The mode chooses the condition placed into the {0} slot. "exact" builds an equality,
    ''' "prefix" appends a trailing wildcard, and any other value builds a substring match. Both the
    ''' column and the parameter pass through the same SqlNormExpr, and the parameter value is also
    ''' normalized in .NET first. This makes both sides of the comparison use the same canonical
    ''' form.
    ''' </summary>
    Private Shared Function SearchByName(term As String, mode As String) As DataTable
        Dim sql As String =
            "SELECT TOP 20" & vbLf &
            "  ItemID," & vbLf &
            "  ItemName," & vbLf &
            "  ItemCode," & vbLf &
            "  ItemMelsavel" & vbLf &
            "FROM TblItem" & vbLf &
            "WHERE " & SilaBusinessRules.SoftDeletePredicate("", "Del") &
            SilaItemMasterQueryHelper.StandardItemFilter(SilaSqlExecutor.GetConnectionString(), "TblItem") & vbLf &
            "  AND {0}" & vbLf &
            "ORDER BY ItemName"

        Dim condition As String = ""
        Dim normExpr As String = VelratoCanonicalTerms.SqlNormExpr("ItemName")
        Dim normParam As String = VelratoCanonicalTerms.SqlNormExpr("@term")

        Select Case mode
            Case "exact"
                condition = normExpr & " = " & normParam
            Case "prefix"
                condition = normExpr & " LIKE " & normParam & " + N'%'"
            Case Else
                condition = normExpr & " LIKE N'%' + " & normParam & " + N'%'"
        End Select

        Return SilaSqlExecutor.ExecuteLookup(
            String.Format(sql, condition),
            New SqlParameter() {
                New SqlParameter("@term", SqlDbType.NVarChar, 300) With {.Value = VelratoCanonicalTerms.NormalizeArabic(term)}
            }, Nothing)
    End Function

    ''' <summary>
    ''' Only alternate columns that exist in the live schema are searched. ItemSecondName is
    ''' compared in normalized form, while the other columns are compared trimmed but otherwise raw.
    ''' The conditions are joined with OR.
    ''' </summary>
    Private Shared Function SearchByAlternate(term As String) As DataTable
        Dim conditions As New List(Of String)()
        Dim alternateColumns As String() = {"ItemSecondName", "ItemPartNumber", "ItemAlraqmAltejary", "ItemModel"}
        For Each alternateColumn In alternateColumns
            If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblItem", alternateColumn) Then
                conditions.Add(If(alternateColumn = "ItemSecondName",
                    VelratoCanonicalTerms.SqlNormExpr(alternateColumn) & " = " & VelratoCanonicalTerms.SqlNormExpr("@term"),
                    "LTRIM(RTRIM(ISNULL(" & alternateColumn & ",N''))) = @raw"))
            End If
        Next

        ' With no alternate columns present, an empty table is returned instead of running a
        ' query. Resolve then treats this as zero matches and moves on to the prefix search.
        If conditions.Count = 0 Then
            Return New DataTable()
        End If

        Return SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 20 ItemID,ItemName,ItemCode,ItemMelsavel" & vbLf &
            "FROM TblItem" & vbLf &
            "WHERE " & SilaBusinessRules.SoftDeletePredicate("", "Del") &
            SilaItemMasterQueryHelper.StandardItemFilter(SilaSqlExecutor.GetConnectionString(), "TblItem") & vbLf &
            "  AND (" & String.Join(" OR ", conditions) & ")" & vbLf &
            "ORDER BY ItemName",
            New SqlParameter() {
                New SqlParameter("@term", SqlDbType.NVarChar, 300) With {.Value = VelratoCanonicalTerms.NormalizeArabic(term)},
                New SqlParameter("@raw", SqlDbType.NVarChar, 300) With {.Value = term.Trim()}
            }, Nothing)
    End Function

    ''' <summary>
    ''' Builds an OR search over the name, full name, code and default barcode, so a row qualifies
    ''' when any one token appears in any of these columns. MatchScore adds fixed weights for each
    ''' hit. Worked example: single-token input found inside ItemName scores 0.70 for the full term
    ''' plus 0.22 for the token, giving 0.92, which clears the 0.86 strong-match bar. A token found
    ''' only in the code and the full name scores 0.20 + 0.18 = 0.38.
    ''' </summary>
    Private Shared Function SearchByLooseTokens(term As String) As DataTable
        Dim tokens As List(Of String) = BuildSearchTokens(term)
        If tokens.Count = 0 Then
            Return New DataTable()
        End If

        Dim conditions As New List(Of String)()
        Dim scoreTerms As New List(Of String)()
        Dim parameters As New List(Of SqlParameter)()

        Dim normName As String = VelratoCanonicalTerms.SqlNormExpr("ItemName")
        Dim normFullName As String = VelratoCanonicalTerms.SqlNormExpr("ItemFullName")
        ' The full term carries only Arabic normalization, while the tokens also have their digits
        ' converted. Because of this, the whole-term weights and the token weights can differ for
        ' input that contains Eastern digits.
        parameters.Add(New SqlParameter("@fullTerm", SqlDbType.NVarChar, 300) With {.Value = VelratoCanonicalTerms.NormalizeArabic(term)})
        scoreTerms.Add("CASE WHEN " & normName & " LIKE N'%' + @fullTerm + N'%' THEN 0.70 ELSE 0 END")
        scoreTerms.Add("CASE WHEN " & normFullName & " LIKE N'%' + @fullTerm + N'%' THEN 0.50 ELSE 0 END")
        scoreTerms.Add("CASE WHEN ISNULL(ItemCode, N'') = @fullTerm THEN 1.00 ELSE 0 END")
        scoreTerms.Add("CASE WHEN ISNULL(DefultItemBarcode, N'') = @fullTerm THEN 0.90 ELSE 0 END")
        For i As Integer = 0 To tokens.Count - 1
            ' Parameter names are numbered with the invariant culture, so they stay @token0,
            ' @token1 and so on under any locale.
            Dim paramName As String = "@token" & i.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim tokenMatch As String =
                "(" & normName & " LIKE N'%' + " & paramName & " + N'%' OR " &
                normFullName & " LIKE N'%' + " & paramName & " + N'%' OR " &
                "ISNULL(ItemCode, N'') LIKE N'%' + " & paramName & " + N'%' OR " &
                "ISNULL(DefultItemBarcode, N'') LIKE N'%' + " & paramName & " + N'%')"
            conditions.Add(tokenMatch)
            scoreTerms.Add("CASE WHEN " & normName & " LIKE N'%' + " & paramName & " + N'%' THEN 0.22 ELSE 0 END")
            scoreTerms.Add("CASE WHEN " & normFullName & " LIKE N'%' + " & paramName & " + N'%' THEN 0.18 ELSE 0 END")
            scoreTerms.Add("CASE WHEN ISNULL(ItemCode, N'') LIKE N'%' + " & paramName & " + N'%' THEN 0.20 ELSE 0 END")
            scoreTerms.Add("CASE WHEN ISNULL(DefultItemBarcode, N'') LIKE N'%' + " & paramName & " + N'%' THEN 0.14 ELSE 0 END")
            parameters.Add(New SqlParameter(paramName, SqlDbType.NVarChar, 100) With {.Value = tokens(i)})
        Next

        Return SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 20" & vbLf &
            "  ItemID," & vbLf &
            "  ItemName," & vbLf &
            "  ItemCode," & vbLf &
            "  ItemMelsavel," & vbLf &
            "  CAST((" & String.Join(" + ", scoreTerms.ToArray()) & ") AS DECIMAL(10,4)) AS MatchScore" & vbLf &
            "FROM TblItem" & vbLf &
            "WHERE " & SilaBusinessRules.SoftDeletePredicate("", "Del") &
            SilaItemMasterQueryHelper.StandardItemFilter(SilaSqlExecutor.GetConnectionString(), "TblItem") & vbLf &
            "  AND (" & String.Join(" OR ", conditions.ToArray()) & ")" & vbLf &
            "ORDER BY MatchScore DESC, ItemName",
            parameters.ToArray(), Nothing)
    End Function

    ''' <summary>
    ''' Splits the normalized text on spaces and tabs. It drops tokens shorter than two characters,
    ''' listed filler words and duplicates, and stops after five tokens. For example, "ab ab c de"
    ''' yields ["ab", "de"]. An empty result makes the loose search return no rows.
    ''' </summary>
    Private Shared Function BuildSearchTokens(term As String) As List(Of String)
        Dim tokens As New List(Of String)()
        Dim normalized As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(term, ""))).Trim()
        If normalized = "" Then Return tokens

        For Each piece In normalized.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Dim token As String = piece.Trim()
            If token.Length < 2 Then Continue For
            If IsIgnoredSearchToken(token) Then Continue For
            If Not tokens.Contains(token) Then tokens.Add(token)
            If tokens.Count >= 5 Then Exit For
        Next

        Return tokens
    End Function

    ''' <summary>
    ''' The comparison is made on the trimmed, lower-cased token against a fixed word list. Tokens
    ''' that match are excluded from the loose search.
    ''' </summary>
    Private Shared Function IsIgnoredSearchToken(token As String) As Boolean
        Select Case token.Trim().ToLowerInvariant()
            Case "حركة", "تقرير", "كشف", "الصنف", "صنف", "المادة", "مادة", "المنتج", "منتج",
                 "في", "من", "الى", "إلى", "على", "مع", "المخزن", "مخزن", "المستودع", "مستودع"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Decimal.TryParse leaves the score at zero when parsing fails, so an unreadable score never
    ''' counts as strong.
    ''' </summary>
    Private Shared Function HasStrongLooseMatch(row As DataRow) As Boolean
        If row Is Nothing OrElse Not row.Table.Columns.Contains("MatchScore") Then Return False
        Dim score As Decimal = 0D
        Decimal.TryParse(Convert.ToString(row("MatchScore")), score)
        Return score >= 0.86D
    End Function

    ''' <summary>
    ''' The name is used for both Name and Text. Code falls back to the ItemID when the row has no
    ''' ItemCode column.
    ''' </summary>
    Private Shared Function BuildEntity(row As DataRow, matchMode As String) As VelratoEntityRef
        Return New VelratoEntityRef("item") With {
            .Id = Convert.ToInt32(row("ItemID")),
            .Name = Convert.ToString(row("ItemName")).Trim(),
            .Text = Convert.ToString(row("ItemName")).Trim(),
            .Code = If(row.Table.Columns.Contains("ItemCode"),
                Convert.ToString(row("ItemCode")).Trim(),
                Convert.ToString(row("ItemID")).Trim()),
            .MatchMode = matchMode,
            .Resolved = True
        }
    End Function

    ''' <summary>
    ''' Every row gets the same baseScore. The secondary label shows the item code, or the ItemID
    ''' when the code is blank.
    ''' </summary>
    Private Shared Function BuildOptions(dt As DataTable, matchMode As String, baseScore As Decimal) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)()
        For Each row As DataRow In dt.Rows
            Dim code As String = If(row.Table.Columns.Contains("ItemCode"),
                Convert.ToString(row("ItemCode")).Trim(),
                "")
            Dim secondaryLabel As String = If(code <> "", code, Convert.ToString(row("ItemID")).Trim())
            options.Add(New VelratoSuggestionOption With {
                .EntityType = "item",
                .EntityId = Convert.ToInt32(row("ItemID")),
                .Label = Convert.ToString(row("ItemName")).Trim(),
                .SecondaryLabel = secondaryLabel,
                .Score = baseScore,
                .MatchMode = matchMode
            })
        Next
        Return options
    End Function

    ''' <summary>
    ''' Rows default to 0.65 when there is no MatchScore column. Rows under 0.35 are dropped, and
    ''' the remaining scores are clamped to the 0.35–0.95 range. For example, a raw score of 1.42
    ''' becomes 0.95, and a score of 0.20 is left out.
    ''' </summary>
    Private Shared Function BuildOptionsWithScores(dt As DataTable, matchMode As String) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)()
        For Each row As DataRow In dt.Rows
            Dim score As Decimal = 0.65D
            If dt.Columns.Contains("MatchScore") Then Decimal.TryParse(Convert.ToString(row("MatchScore")), score)
            If score < 0.35D Then Continue For
            Dim code As String = If(row.Table.Columns.Contains("ItemCode"),
                Convert.ToString(row("ItemCode")).Trim(),
                "")
            Dim secondaryLabel As String = If(code <> "", code, Convert.ToString(row("ItemID")).Trim())
            options.Add(New VelratoSuggestionOption With {
                .EntityType = "item",
                .EntityId = Convert.ToInt32(row("ItemID")),
                .Label = Convert.ToString(row("ItemName")).Trim(),
                .SecondaryLabel = secondaryLabel,
                .Score = Math.Min(0.95D, Math.Max(0.35D, score)),
                .MatchMode = matchMode
            })
        Next
        Return options
    End Function

    ''' <summary>
    ''' Text, Name and Code are checked in that order, and the first one that is not blank is used.
    ''' A missing reference, or one whose fields are all blank, gives an empty string, which makes
    ''' Resolve return at once.
    ''' </summary>
    Private Shared Function GetSourceText(itemRef As VelratoEntityRef) As String
        If itemRef Is Nothing Then Return ""
        If Not String.IsNullOrWhiteSpace(itemRef.Text) Then Return itemRef.Text
        If Not String.IsNullOrWhiteSpace(itemRef.Name) Then Return itemRef.Name
        If Not String.IsNullOrWhiteSpace(itemRef.Code) Then Return itemRef.Code
        Return ""
    End Function
End Class
