' Turns a store reference's text into one resolved store or a ranked list of store suggestions,
' and loads a store by ID for a user's pick. Resolve runs a scored SQL contains search and keeps
' what SilaPermissionService.FilterStoreRows returns. Only when nothing is left does it fall back
' to SearchApproximateStores, which scores a bounded candidate list in memory with edit-distance
' and token comparisons. HasOneStrongStoreMatch decides when several SQL rows still yield one
' answer.
Imports System.Data.SqlClient

Public NotInheritable Class SilaStoreResolver

    Private Sub New()
    End Sub

    Public Shared Function Resolve(storeRef As VelratoEntityRef, Optional logContext As SilaAiLogContext = Nothing) As SilaEntityResolutionResult

        ' Text wins over Name; a Nothing reference or blank values return the result with no
        ' entity and no suggestions.
        Dim storeLookupText As String = ""
        If storeRef IsNot Nothing Then
            storeLookupText = If(storeRef.Text, "")
            If storeLookupText = "" Then storeLookupText = If(storeRef.Name, "")
        End If

        Dim result As New SilaEntityResolutionResult("store", storeLookupText)

        If String.IsNullOrWhiteSpace(storeLookupText) Then
            Return result
        End If

        ' Exact name scores 1.0, prefix 0.95 and contains elsewhere 0.75, so for "Main" the name
        ' "Main Depot" gets 0.95. Best score comes first, which HasOneStrongStoreMatch relies on.
        ' @likeTerm escapes [, % and _ so a typed "50%" matches a literal percent sign.
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 20
  StoreID,
  StoreName,
  CASE
    WHEN StoreName = @term THEN 1.0
    WHEN StoreName LIKE @likeTerm + N'%' THEN 0.95
    WHEN StoreName LIKE N'%' + @likeTerm + N'%' THEN 0.75
    ELSE 0.25
  END AS MatchScore
FROM TblStore
WHERE StoreName LIKE N'%' + @likeTerm + N'%'
ORDER BY MatchScore DESC, StoreName",
            New SqlParameter() {
                New SqlParameter("@term", SqlDbType.NVarChar, 200) With {.Value = storeLookupText.Trim()},
                New SqlParameter("@likeTerm", SqlDbType.NVarChar) With {.Value = storeLookupText.Trim().Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")}
            },
            logContext)

        ' A store filtered out here counts as no match and sends the search to the approximate
        ' path.
        dt = SilaPermissionService.FilterStoreRows(dt, logContext)

        ' Approximate candidates are only offered as suggestions, never auto-resolved.
        If dt.Rows.Count = 0 Then
            dt = SearchApproximateStores(storeLookupText, logContext)

            For Each row As DataRow In dt.Rows
                result.Suggestions.Add(New VelratoSuggestionOption() With {
                    .EntityType = "store",
                    .EntityId = Convert.ToInt32(row("StoreID")),
                    .Label = Convert.ToString(row("StoreName")).Trim(),
                    .Score = Convert.ToDecimal(row("MatchScore")),
                    .MatchMode = "approximate"
                })
            Next

            Return result
        End If

        ' One row resolves at any score; several rows resolve only when exactly one scores 0.95 or
        ' more. So scores 1.0, 0.75, 0.75 pick row 0, while 0.95, 0.95 become suggestions. A lone
        ' 0.75 row gets MatchMode "contains".
        If dt.Rows.Count = 1 OrElse HasOneStrongStoreMatch(dt) Then
            result.ResolvedEntity = New VelratoEntityRef("store") With {
                .Id = Convert.ToInt32(dt.Rows(0)("StoreID")),
                .Name = Convert.ToString(dt.Rows(0)("StoreName")).Trim(),
                .Text = Convert.ToString(dt.Rows(0)("StoreName")).Trim(),
                .MatchMode = If(Convert.ToDecimal(dt.Rows(0)("MatchScore")) >= 0.95D, "deterministic", "contains"),
                .Resolved = True
            }
            Return result
        End If

        ' Comparable contains matches become suggestions in the query's score order.
        For Each row As DataRow In dt.Rows
            result.Suggestions.Add(New VelratoSuggestionOption() With {
                .EntityType = "store",
                .EntityId = Convert.ToInt32(row("StoreID")),
                .Label = Convert.ToString(row("StoreName")).Trim(),
                .Score = Convert.ToDecimal(row("MatchScore")),
                .MatchMode = "contains"
            })
        Next

        Return result
    End Function

    ''' <summary>
    ''' Only the first 100 named stores in alphabetical order are candidates, so later stores cannot
    ''' be suggested however similar they are.
    ''' </summary>
    Private Shared Function SearchApproximateStores(term As String, Optional logContext As SilaAiLogContext = Nothing) As DataTable
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 100
  StoreID,
  StoreName
FROM TblStore
WHERE ISNULL(StoreName, N'') <> N''
ORDER BY StoreName",
            Array.Empty(Of SqlParameter)(),
            logContext)

        dt = SilaPermissionService.FilterStoreRows(dt, logContext)

        Dim result As New DataTable()
        result.Columns.Add("StoreID", GetType(Integer))
        result.Columns.Add("StoreName", GetType(String))
        result.Columns.Add("MatchScore", GetType(Decimal))

        ' Term and store names are normalized the same way; a term that normalizes to empty
        ' returns the empty three-column table.
        Dim normalizedTerm As String = VelratoCanonicalTerms.NormalizeArabic(If(term, "")).ToLowerInvariant()
        If normalizedTerm = "" Then
            Return result
        End If

        For Each row As DataRow In dt.Rows
            Dim storeName As String = Convert.ToString(row("StoreName")).Trim()
            Dim normalizedStoreName As String = VelratoCanonicalTerms.NormalizeArabic(storeName).ToLowerInvariant()
            ' Takes the best of three measures. For "main" against "the maine depot", the token
            ' pair "main"/"maine" gives 1 - 1/5 = 0.8, above the 0.72 cut.
            Dim score As Decimal = Math.Max(VelratoCanonicalTerms.SimilarityScore(normalizedTerm, normalizedStoreName), CharacterSimilarity(normalizedTerm, normalizedStoreName))
            score = Math.Max(score, BestTokenSimilarity(normalizedTerm, normalizedStoreName))

            If score >= 0.72D Then
                result.Rows.Add(
                    Convert.ToInt32(row("StoreID")),
                    storeName,
                    score)
            End If
        Next

        Dim view As DataView = result.DefaultView
        view.Sort = "MatchScore DESC, StoreName ASC"

        ' Copies the sorted rows into a clone, stopping at 20.
        Dim limitedResult As DataTable = result.Clone()
        Dim addedCount As Integer = 0
        For Each rowView As DataRowView In view
            limitedResult.ImportRow(rowView.Row)
            addedCount += 1
            If addedCount >= Math.Max(1, 20) Then Exit For
        Next

        Return limitedResult
    End Function

    Private Shared Function BestTokenSimilarity(leftText As String, rightText As String) As Decimal
        Dim result As Decimal = 0D

        ' Splits only on spaces and keeps the best token-pair score; an empty side gives 0.
        For Each leftToken In (If(leftText, "")).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            For Each rightToken In (If(rightText, "")).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                result = Math.Max(result, CharacterSimilarity(leftToken, rightToken))
            Next
        Next

        Return result
    End Function

    Private Shared Function CharacterSimilarity(leftText As String, rightText As String) As Decimal
        Dim left As String = If(leftText, "").Trim()
        Dim right As String = If(rightText, "").Trim()
        If left = "" OrElse right = "" Then Return 0D
        If left = right Then Return 1D

        Dim maxLength As Integer = Math.Max(left.Length, right.Length)
        If maxLength <= 0 Then Return 0D

        Dim distance As Integer = LevenshteinDistance(left, right)
        ' Distance is taken relative to the longer trimmed string: "stor" vs "store" gives 1 - 1/5
        ' = 0.8, and "kitten" vs "sitting" gives 1 - 3/7 ≈ 0.57.
        Dim result As Decimal = 1D - (CDec(distance) / CDec(maxLength))
        If result < 0D Then Return 0D
        Return result
    End Function

    ''' <summary>
    ''' Edit distance by dynamic programming over a (left+1) by (right+1) matrix whose row and
    ''' column 0 hold distances from the empty string; cost grows with the product of the lengths.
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
                Dim cost As Integer = If(leftValue(i - 1) = rightValue(j - 1), 0, 1)
                matrix(i, j) = Math.Min(Math.Min(matrix(i - 1, j) + 1, matrix(i, j - 1) + 1), matrix(i - 1, j - 1) + cost)
            Next
        Next

        Return matrix(leftLength, rightLength)
    End Function

    Private Shared Function HasOneStrongStoreMatch(dt As DataTable) As Boolean
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return False
        If Not dt.Columns.Contains("MatchScore") Then Return dt.Rows.Count = 1
        ' Rows arrive sorted by score, so a weak top row means no row is strong; without a
        ' MatchScore column, only a single row counts.
        If Convert.ToDecimal(dt.Rows(0)("MatchScore")) < 0.95D Then Return False

        Dim strongCount As Integer = 0
        For Each row As DataRow In dt.Rows
            If Convert.ToDecimal(row("MatchScore")) >= 0.95D Then
                strongCount += 1
            End If
        Next

        Return strongCount = 1
    End Function

    Public Shared Function LookupById(storeId As Integer, Optional logContext As SilaAiLogContext = Nothing) As VelratoEntityRef
        ' Non-positive or disallowed IDs return Nothing before any query, and any result other
        ' than exactly one row also returns Nothing.
        If storeId <= 0 Then Return Nothing
        If Not SilaPermissionService.CanUseStoreForCurrentContext(storeId, logContext) Then Return Nothing

        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1
  StoreID,
  StoreName
FROM TblStore
WHERE StoreID = @id",
            New SqlParameter() {
                New SqlParameter("@id", SqlDbType.Int) With {.Value = storeId}
            },
            logContext)

        If dt.Rows.Count <> 1 Then Return Nothing

        Return New VelratoEntityRef("store") With {
            .Id = Convert.ToInt32(dt.Rows(0)("StoreID")),
            .Name = Convert.ToString(dt.Rows(0)("StoreName")).Trim(),
            .Text = Convert.ToString(dt.Rows(0)("StoreName")).Trim(),
            .MatchMode = "picked",
            .Resolved = True
        }
    End Function

End Class
