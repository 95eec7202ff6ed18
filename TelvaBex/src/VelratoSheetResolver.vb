' Turns a requested invoice kind or receipt book type into one TblSheet row or a ranked list of
' sheet options. Each public entry point picks a query: explicit document types, a canonical
' TblNoName, or a broad LIKE search. It then accepts a lone row, accepts a sheet whose name
' clearly wins against the user's text, or scores every row into suggestions. Scores are decimals
' from 0 to 1 checked against fixed thresholds: 0.3 to be listed, and 0.9 with a 0.05 lead to
' auto-pick. Every list is sorted by score descending, then by label.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports TelvaBex.SilaBusinessRules

''' <summary>
''' Resolves a requested invoice kind or receipt book type to one printable sheet from TblSheet, or
''' to a ranked suggestion list. Rows pass through SilaPermissionService before use, and the
''' class holds no state.
''' </summary>
Public NotInheritable Class VelratoSheetResolver
    ''' <summary>
    ''' The private constructor blocks instantiation, since every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Tries four outcomes in order: a single exact row, a sheet whose name the user's text singles
    ''' out, a scored list of all matching rows, and, when the targeted query finds nothing, an
    ''' approximate search. The kind is trimmed and lower-cased before lookup, so "  Sales " and
    ''' "sales" behave the same.
    ''' </summary>
    Public Shared Function ResolveInvoiceDocumentKind(documentKind As String, userText As String, Optional logContext As SilaAiLogContext = Nothing) As SilaEntityResolutionResult
        Dim normalizedKind = If(documentKind, "").Trim().ToLowerInvariant()
        Dim result As New SilaEntityResolutionResult("document_type", normalizedKind)
        Dim documentTypes = GetInvoiceDocumentTypesForKind(normalizedKind)
        Dim canonicalTable = GetInvoiceCanonicalTblNoName(normalizedKind)
        ' A kind with neither document types nor a canonical table yields a result with no entity
        ' and no suggestions.
        If documentTypes.Count = 0 AndAlso canonicalTable = "" Then Return result
        ' The two ambiguous kinds never auto-resolve. Even a single matching row is returned as a
        ' suggestion so the user must choose.
        Dim isAmbiguousInvoiceKind = String.Equals(normalizedKind, "return_ambiguous", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(normalizedKind, "preliminary_ambiguous", StringComparison.OrdinalIgnoreCase)

        ' Document types take priority. The canonical table is queried only when the type list is
        ' empty.
        Dim rows = If(documentTypes.Count > 0,
                      SearchInvoiceSheetsByDocumentTypes(documentTypes, logContext),
                      SearchInvoiceSheetsByCanonicalTable(canonicalTable, logContext))
        If rows.Rows.Count = 1 AndAlso Not isAmbiguousInvoiceKind Then
            result.ResolvedEntity = BuildEntity(rows.Rows(0), "exact")
        ElseIf rows.Rows.Count > 0 Then
            ' PickSpecificInvoiceSheet returns a row only for a clear winner. Otherwise every row
            ' is offered, with scores floored at 0.95 by BuildInvoiceOptions.
            Dim specificRow = If(isAmbiguousInvoiceKind, Nothing, PickSpecificInvoiceSheet(rows, normalizedKind, userText))
            If specificRow IsNot Nothing Then
                result.ResolvedEntity = BuildEntity(specificRow, "specific_sheet_name")
            Else
                result.Suggestions = BuildInvoiceOptions(rows, normalizedKind, userText, "canonical_document_type")
            End If
        Else
            ' Zero rows from the targeted query fall through to the scored approximate search
            ' rather than an empty result.
            result.Suggestions = SearchApproximateInvoiceSheets(normalizedKind, userText, logContext)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Unlike the invoice path, there is no name-based auto-pick. Several canonical rows always
    ''' become suggestions with a flat 0.95 score, in the query's SheetName order.
    ''' </summary>
    Public Shared Function ResolveReceiptBookType(bookType As String, userText As String, Optional logContext As SilaAiLogContext = Nothing) As SilaEntityResolutionResult
        Dim normalizedType = If(bookType, "").Trim().ToLowerInvariant()
        Dim result As New SilaEntityResolutionResult("document_type", normalizedType)
        Dim canonicalTable = GetReceiptCanonicalTblNoName(normalizedType)
        ' An unknown book type skips the canonical query and goes straight to the approximate
        ' receipt search.
        If canonicalTable = "" Then
            result.Suggestions = SearchApproximateReceiptSheets(normalizedType, userText, logContext)
            Return result
        End If

        Dim rows = SearchSheetsByCanonicalTable(canonicalTable, logContext)
        If rows.Rows.Count = 1 Then
            result.ResolvedEntity = BuildEntity(rows.Rows(0), "exact")
        ElseIf rows.Rows.Count > 1 Then
            result.Suggestions = BuildOptions(rows, "canonical_receipt_type", 0.95D)
        Else
            result.Suggestions = SearchApproximateReceiptSheets(normalizedType, userText, logContext)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing for non-positive ids, missing or deleted sheets, and sheets the current
    ''' context may not use. The permission check runs per id here instead of through
    ''' FilterSheetRows.
    ''' </summary>
    Public Shared Function LookupById(sheetId As Integer, Optional logContext As SilaAiLogContext = Nothing) As VelratoEntityRef
        If sheetId <= 0 Then Return Nothing

        Dim dt = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1
  s.SheetID,
  s.SheetName,
  s.DocumentType,
  s.TblNoName
FROM TblSheet s
WHERE ISNULL(s.Del, 0) <> 1
  AND s.SheetID = @id",
            New SqlParameter() {New SqlParameter("@id", SqlDbType.Int) With {.Value = sheetId}},
            logContext
        )

        If dt.Rows.Count <> 1 Then Return Nothing
        If Not SilaPermissionService.CanUseSheetForCurrentContext(sheetId, logContext) Then Return Nothing
        Return BuildEntity(dt.Rows(0), "picked")
    End Function

    ''' <summary>
    ''' Always returns a list, capped at 20 options. An unknown kind falls back to every selectable
    ''' invoice-like sheet (up to 50 rows before filtering), so a caller can still show choices.
    ''' </summary>
    Public Shared Function GetInvoiceSheetOptions(documentKind As String, userText As String, Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoSuggestionOption)
        Dim normalizedKind = If(documentKind, "").Trim().ToLowerInvariant()
        Dim documentTypes = GetInvoiceDocumentTypesForKind(normalizedKind)
        Dim canonicalTable = GetInvoiceCanonicalTblNoName(normalizedKind)
        Dim rows As DataTable = Nothing
        ' Unlike ResolveInvoiceDocumentKind, a Nothing type list is tolerated here.
        If documentTypes IsNot Nothing AndAlso documentTypes.Count > 0 Then
            rows = SearchInvoiceSheetsByDocumentTypes(documentTypes, logContext)
        ElseIf canonicalTable <> "" Then
            rows = SearchInvoiceSheetsByCanonicalTable(canonicalTable, logContext)
        Else
            rows = SearchSelectableInvoiceSheets(logContext)
        End If
        Dim options = BuildInvoiceOptions(rows, normalizedKind, userText, "invoice_print_selectable")
        If options.Count > 20 Then options = options.Take(20).ToList()
        Return options
    End Function

    ''' <summary>
    ''' Null book type and text are passed on as empty strings. An empty book type lifts every
    ''' matching sheet to at least 0.8, so the whole receipt set is listed.
    ''' </summary>
    Public Shared Function GetReceiptSheetOptions(bookType As String, userText As String, Optional logContext As SilaAiLogContext = Nothing) As List(Of VelratoSuggestionOption)
        Dim options = SearchApproximateReceiptSheets(If(bookType, ""), If(userText, ""), logContext)
        If options Is Nothing Then options = New List(Of VelratoSuggestionOption)()
        If options.Count > 20 Then options = options.Take(20).ToList()
        Return options
    End Function

    Private Shared Function SearchInvoiceSheetsByCanonicalTable(tblNoName As String, logContext As SilaAiLogContext) As DataTable
        Return SearchSheetsByCanonicalTable(tblNoName, logContext)
    End Function

    ''' <summary>
    ''' Matches sheets whose own TblNoName or whose document type's TblNoName contains the Fatora
    ''' fragment. It takes no parameters and returns at most 50 rows, ordered by name.
    ''' </summary>
    Private Shared Function SearchSelectableInvoiceSheets(logContext As SilaAiLogContext) As DataTable
        Return SilaPermissionService.FilterSheetRows(SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 50
  s.SheetID,
  s.SheetName,
  s.DocumentType,
  s.TblNoName
FROM TblSheet s
WHERE ISNULL(s.Del, 0) <> 1
  AND (
      s.TblNoName LIKE N'%Fatora%'
      OR s.DocumentType IN (
          SELECT dt.DocumentType
          FROM TblDocumentType dt
          WHERE dt.TblNoName LIKE N'%Fatora%'
      )
  )
ORDER BY s.SheetName, s.SheetID",
            New SqlParameter() {},
            logContext
        ), logContext)
    End Function

    ''' <summary>
    ''' Positive, distinct ids are kept in first-seen order. For example, {3, 0, 3, 7} becomes
    ''' "3,7". With no usable id, an empty table is returned and no query runs.
    ''' </summary>
    Private Shared Function SearchInvoiceSheetsByDocumentTypes(documentTypes As IEnumerable(Of Integer), logContext As SilaAiLogContext) As DataTable
        Dim cleaned As New List(Of Integer)()
        If documentTypes IsNot Nothing Then
            For Each documentType In documentTypes
                If documentType > 0 AndAlso Not cleaned.Contains(documentType) Then cleaned.Add(documentType)
            Next
        End If
        If cleaned.Count = 0 Then Return New DataTable()

        ' The ids are joined into the IN list as integer text, because the executor is given no
        ' parameters for them.
        Dim inList = String.Join(",", cleaned.ToArray())
        Return SilaPermissionService.FilterSheetRows(SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 50
  s.SheetID,
  s.SheetName,
  s.DocumentType,
  s.TblNoName
FROM TblSheet s
WHERE ISNULL(s.Del, 0) <> 1
  AND s.DocumentType IN (" & inList & ")
ORDER BY " & SilaDocumentTypeNames.DisplayOrderSql("s.DocumentType") & ", s.SheetID",
            New SqlParameter() {},
            logContext
        ), logContext)
    End Function

    ''' <summary>
    ''' Selects sheets whose document type maps to exactly this TblNoName, capped at 20 rows,
    ''' ordered by SheetName then SheetID.
    ''' </summary>
    Private Shared Function SearchSheetsByCanonicalTable(tblNoName As String, logContext As SilaAiLogContext) As DataTable
        Return SilaPermissionService.FilterSheetRows(SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 20
  s.SheetID,
  s.SheetName,
  s.DocumentType,
  s.TblNoName
FROM TblSheet s
WHERE ISNULL(s.Del, 0) <> 1
  AND s.DocumentType IN (
      SELECT dt.DocumentType
      FROM TblDocumentType dt
      WHERE dt.TblNoName = @tbl_no_name
  )
ORDER BY s.SheetName, s.SheetID",
            New SqlParameter() {New SqlParameter("@tbl_no_name", SqlDbType.NVarChar, 200) With {.Value = tblNoName}},
            logContext
        ), logContext)
    End Function

    ''' <summary>
    ''' Finds receipt-like sheets by the Esal table fragment or the listed Arabic name fragments. It
    ''' scores them against the book type and the user's text, keeps scores of 0.3 or more, and
    ''' returns the top 20.
    ''' </summary>
    Private Shared Function SearchApproximateReceiptSheets(bookType As String, userText As String, logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
        Dim rows = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 50
  s.SheetID,
  s.SheetName,
  s.DocumentType,
  s.TblNoName
FROM TblSheet s
WHERE ISNULL(s.Del, 0) <> 1
  AND (s.TblNoName LIKE N'%Esal%' OR s.SheetName LIKE N'%إيصال%' OR s.SheetName LIKE N'%ايصال%' OR s.SheetName LIKE N'%قبض%' OR s.SheetName LIKE N'%دفع%')
ORDER BY s.SheetName, s.SheetID",
            New SqlParameter() {},
            logContext
        )
        rows = SilaPermissionService.FilterSheetRows(rows, logContext)

        Dim scored As New List(Of VelratoSuggestionOption)()
        Dim sourceText = If(userText, "")
        For Each row As DataRow In rows.Rows
            Dim sheetName = Convert.ToString(row("SheetName")).Trim()
            Dim tblNoName = Convert.ToString(row("TblNoName")).Trim()
            Dim score = ScoreReceiptSheet(bookType, sourceText, sheetName, tblNoName)
            ' With no book type, every filtered row scores at least 0.8, which guarantees it
            ' clears the 0.3 threshold.
            If String.IsNullOrWhiteSpace(bookType) Then score = Math.Max(score, 0.8D)
            If score >= 0.3D Then
                scored.Add(New VelratoSuggestionOption() With {
                    .EntityType = "document_type",
                    .EntityId = Convert.ToInt32(row("SheetID")),
                    .Label = sheetName,
                    .SecondaryLabel = tblNoName,
                    .Score = score,
                    .MatchMode = "approximate_receipt"
                })
            End If
        Next

        ' Options sort by descending score, treating a null score as 0. Ties are broken by label,
        ' ignoring case, so the order is stable for equal scores.
        scored.Sort(Function(left, right)
                        Dim byScore = right.Score.GetValueOrDefault().CompareTo(left.Score.GetValueOrDefault())
                        If byScore <> 0 Then Return byScore
                        Return String.Compare(left.Label, right.Label, StringComparison.OrdinalIgnoreCase)
                    End Function)

        Dim result As New List(Of VelratoSuggestionOption)()
        For Each item In scored
            If result.Count >= 20 Then Exit For
            result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>
    ''' When the kind maps to document types, rows come from those types, and each row is floored at
    ''' 0.9 regardless of wording. Otherwise the broad Fatora search is scored purely on table and
    ''' name similarity.
    ''' </summary>
    Private Shared Function SearchApproximateInvoiceSheets(documentKind As String, userText As String, logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
        Dim documentTypes = GetInvoiceDocumentTypesForKind(documentKind)
        Dim rows As DataTable
        If documentTypes.Count > 0 Then
            rows = SearchInvoiceSheetsByDocumentTypes(documentTypes, logContext)
        Else
            rows = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 50
  s.SheetID,
  s.SheetName,
  s.DocumentType,
  s.TblNoName
FROM TblSheet s
WHERE ISNULL(s.Del, 0) <> 1
  AND (
      s.TblNoName LIKE N'%Fatora%'
      OR s.DocumentType IN (
          SELECT dt.DocumentType
          FROM TblDocumentType dt
          WHERE dt.TblNoName LIKE N'%Fatora%'
      )
  )
ORDER BY s.SheetName, s.SheetID",
                New SqlParameter() {},
                logContext
            )
            rows = SilaPermissionService.FilterSheetRows(rows, logContext)
        End If

        Dim scored As New List(Of VelratoSuggestionOption)()
        Dim sourceText = If(userText, "")
        For Each row As DataRow In rows.Rows
            Dim sheetName = Convert.ToString(row("SheetName")).Trim()
            Dim tblNoName = Convert.ToString(row("TblNoName")).Trim()
            Dim score = ScoreInvoiceSheet(documentKind, sourceText, sheetName, tblNoName)
            ' The 0.9 floor is applied after ScoreInvoiceSheet's 0.49 cap, so a sheet carrying the
            ' Arabic fragments checked by IsReturnSheetName still lists at 0.9 when document types
            ' are known.
            If documentTypes.Count > 0 Then score = Math.Max(score, 0.9D)
            If score >= 0.3D Then
                scored.Add(New VelratoSuggestionOption() With {
                    .EntityType = "document_type",
                    .EntityId = Convert.ToInt32(row("SheetID")),
                    .Label = sheetName,
                    .SecondaryLabel = Convert.ToString(row("SheetID")).Trim(),
                    .Score = score,
                    .MatchMode = "approximate"
                })
            End If
        Next

        scored.Sort(Function(left, right)
                        Dim byScore = right.Score.GetValueOrDefault().CompareTo(left.Score.GetValueOrDefault())
                        If byScore <> 0 Then Return byScore
                        Return String.Compare(left.Label, right.Label, StringComparison.OrdinalIgnoreCase)
                    End Function)

        Dim result As New List(Of VelratoSuggestionOption)()
        For Each item In scored
            If result.Count >= 20 Then Exit For
            result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Needs at least two rows. It tracks the best and second-best scores in one pass. For example,
    ''' with scores 0.96 and 0.92 the lead is 0.04, which is under 0.05, so nothing is picked. With
    ''' 0.96 and 0.90 the first row wins.
    ''' </summary>
    Private Shared Function PickSpecificInvoiceSheet(dt As DataTable, documentKind As String, userText As String) As DataRow
        If dt Is Nothing OrElse dt.Rows.Count <= 1 Then Return Nothing
        Dim bestRow As DataRow = Nothing
        Dim bestScore As Decimal = 0D
        Dim secondScore As Decimal = 0D
        For Each row As DataRow In dt.Rows
            Dim tokenMatches As Integer = 0
            Dim score = ScoreSpecificInvoiceSheet(documentKind, userText, Convert.ToString(row("SheetName")).Trim(), tokenMatches)
            ' Strict greater-than keeps the first of equal top scores. The equal score then lands
            ' in secondScore, so a tie always leaves a lead of zero and is rejected.
            If score > bestScore Then
                secondScore = bestScore
                bestScore = score
                bestRow = row
            ElseIf score > secondScore Then
                secondScore = score
            End If
        Next

        If bestRow Is Nothing Then Return Nothing
        If bestScore >= 0.9D AndAlso (bestScore - secondScore) >= 0.05D Then Return bestRow
        Return Nothing
    End Function

    ''' <summary>
    ''' Every row gets a score of at least 0.95, so only strong name matches rise above the rest.
    ''' For example, three token hits give 0.96, and a full name match gives 1. MatchMode switches
    ''' to specific_sheet_name whenever any token matched, even if the score stays at the 0.95
    ''' floor.
    ''' </summary>
    Private Shared Function BuildInvoiceOptions(dt As DataTable, documentKind As String, userText As String, matchMode As String) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        If dt Is Nothing Then Return result
        For Each row As DataRow In dt.Rows
            Dim tokenMatches As Integer = 0
            Dim sheetName = Convert.ToString(row("SheetName")).Trim()
            Dim score = Math.Max(0.95D, ScoreSpecificInvoiceSheet(documentKind, userText, sheetName, tokenMatches))
            result.Add(New VelratoSuggestionOption() With {
                .EntityType = "document_type",
                .EntityId = Convert.ToInt32(row("SheetID")),
                .Label = sheetName,
                .SecondaryLabel = Convert.ToString(row("SheetID")).Trim(),
                .Score = score,
                .MatchMode = If(tokenMatches > 0, "specific_sheet_name", matchMode)
            })
        Next

        result.Sort(Function(left, right)
                        Dim byScore = right.Score.GetValueOrDefault().CompareTo(left.Score.GetValueOrDefault())
                        If byScore <> 0 Then Return byScore
                        Return String.Compare(left.Label, right.Label, StringComparison.OrdinalIgnoreCase)
                    End Function)
        Return result
    End Function

    ''' <summary>
    ''' Counts how many distinctive words from the sheet name appear in the normalized user text.
    ''' Each hit adds 0.02 to a 0.9 base, capped at +0.08. For example, 1 hit gives 0.92, 3 give
    ''' 0.96, and 4 or more give 0.98. A score of 1 needs the whole normalized name inside the text
    ''' plus at least one hit. With no hits the score is 0.
    ''' </summary>
    Private Shared Function ScoreSpecificInvoiceSheet(documentKind As String, userText As String, sheetName As String, ByRef tokenMatches As Integer) As Decimal
        tokenMatches = 0
        Dim normalizedSource = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).ToLowerInvariant()
        Dim normalizedSheet = VelratoCanonicalTerms.NormalizeArabic(If(sheetName, "")).ToLowerInvariant()
        ' Empty user text or an empty sheet name scores 0 and leaves tokenMatches at 0.
        If normalizedSource = "" OrElse normalizedSheet = "" Then Return 0D

        Dim tokens = SpecificSheetTokens(sheetName, documentKind)
        For Each token In tokens
            If token <> "" AndAlso normalizedSource.Contains(token) Then tokenMatches += 1
        Next

        Dim score As Decimal = 0D
        If tokenMatches > 0 Then score = Math.Max(score, 0.9D + Math.Min(0.08D, tokenMatches * 0.02D))
        If normalizedSource.Contains(normalizedSheet) AndAlso tokenMatches > 0 Then score = Math.Max(score, 1D)
        Return score
    End Function

    ''' <summary>
    ''' Splits the normalized, lower-cased sheet name on whitespace. It drops words in the generic
    ''' set, drops one-character tokens unless they are digits, and removes duplicates while keeping
    ''' first-seen order. The tokens share the normalization applied to the user text, so Contains
    ''' comparisons line up.
    ''' </summary>
    Private Shared Function SpecificSheetTokens(sheetName As String, documentKind As String) As List(Of String)
        Dim result As New List(Of String)()
        Dim normalizedSheet = VelratoCanonicalTerms.NormalizeArabic(If(sheetName, "")).ToLowerInvariant()
        If normalizedSheet = "" Then Return result

        Dim generic As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "فاتورة", "الفاتورة", "فواتير", "الفواتير",
            "مبيعات", "المبيعات", "بيع", "البيع",
            "مشتريات", "المشتريات", "شراء", "الشراء",
            "مردود", "مردودات", "المردود", "المردودات",
            "مرتجع", "مرتجعات", "المرتجع", "المرتجعات"
        }
        For Each part In Regex.Split(normalizedSheet, "\s+")
            Dim token = If(part, "").Trim()
            If token = "" OrElse generic.Contains(token) Then Continue For
            If token.Length < 2 AndAlso Not Regex.IsMatch(token, "^\d+$") Then Continue For
            If Not result.Contains(token) Then result.Add(token)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the higher of two scores: 1 for an exact canonical TblNoName match, and a lexical
    ''' score. The lexical score is SimilarityScore lifted to 1 for equal names, 0.95 when either
    ''' name is a prefix of the other, and 0.85 when either contains the other.
    ''' </summary>
    Private Shared Function ScoreInvoiceSheet(documentKind As String, sourceText As String, sheetName As String, tblNoName As String) As Decimal
        Dim score As Decimal = 0D
        Dim canonicalTableName = GetInvoiceCanonicalTblNoName(documentKind)
        If canonicalTableName <> "" AndAlso String.Equals(canonicalTableName, tblNoName, StringComparison.OrdinalIgnoreCase) Then
            score = 1D
        End If

        Dim normalizedSource = VelratoCanonicalTerms.NormalizeArabic(If(sourceText, "")).ToLowerInvariant()
        Dim normalizedSheet = VelratoCanonicalTerms.NormalizeArabic(If(sheetName, "")).ToLowerInvariant()
        Dim lexicalScore = VelratoCanonicalTerms.SimilarityScore(sourceText, sheetName)

        If normalizedSource <> "" AndAlso normalizedSheet <> "" Then
            If normalizedSheet = normalizedSource Then
                lexicalScore = Math.Max(lexicalScore, 1D)
            End If
            If normalizedSheet.StartsWith(normalizedSource, StringComparison.OrdinalIgnoreCase) OrElse normalizedSource.StartsWith(normalizedSheet, StringComparison.OrdinalIgnoreCase) Then
                lexicalScore = Math.Max(lexicalScore, 0.95D)
            End If
            If normalizedSheet.Contains(normalizedSource) OrElse normalizedSource.Contains(normalizedSheet) Then
                lexicalScore = Math.Max(lexicalScore, 0.85D)
            End If
        End If

        Dim finalScore = Math.Max(score, lexicalScore)
        ' A sheet whose name contains the fragments checked by IsReturnSheetName is capped at 0.49
        ' unless the user's text shows HasReturnIntent. The capped sheet still passes the 0.3
        ' listing threshold but ranks below ordinary matches.
        If IsReturnSheetName(normalizedSheet) AndAlso Not HasReturnIntent(normalizedSource) Then
            finalScore = Math.Min(finalScore, 0.49D)
        End If
        Return finalScore
    End Function

    ''' <summary>
    ''' Unlike ScoreInvoiceSheet, the canonical check is a case-insensitive prefix match on
    ''' TblNoName. The result is simply the higher of that and SimilarityScore, with no return-name
    ''' penalty.
    ''' </summary>
    Private Shared Function ScoreReceiptSheet(bookType As String, sourceText As String, sheetName As String, tblNoName As String) As Decimal
        Dim canonicalScore As Decimal = 0D
        Dim canonicalTableName = GetReceiptCanonicalTblNoName(bookType)
        If canonicalTableName <> "" AndAlso tblNoName.StartsWith(canonicalTableName, StringComparison.OrdinalIgnoreCase) Then
            canonicalScore = 1D
        End If

        Dim lexicalScore = VelratoCanonicalTerms.SimilarityScore(sourceText, sheetName)
        Return Math.Max(canonicalScore, lexicalScore)
    End Function

    ''' <summary>
    ''' Accepts a wider set of fragments than IsReturnSheetName, so text may signal intent with
    ''' words that never appear in a sheet name.
    ''' </summary>
    Private Shared Function HasReturnIntent(normalizedSource As String) As Boolean
        Dim text = If(normalizedSource, "")
        Return text.Contains("مردود") OrElse text.Contains("مرتجع") OrElse text.Contains("ارجاع") OrElse text.Contains("رجع")
    End Function

    Private Shared Function IsReturnSheetName(normalizedSheetName As String) As Boolean
        Dim text = If(normalizedSheetName, "")
        Return text.Contains("مردود") OrElse text.Contains("مرتجع")
    End Function

    ''' <summary>
    ''' Both Name and Text take the trimmed SheetName, and Code takes TblNoName. A DBNull column
    ''' converts to an empty string rather than failing, but SheetID must be present.
    ''' </summary>
    Private Shared Function BuildEntity(row As DataRow, matchMode As String) As VelratoEntityRef
        Return New VelratoEntityRef("document_type") With {
            .Id = Convert.ToInt32(row("SheetID")),
            .Name = Convert.ToString(row("SheetName")).Trim(),
            .Text = Convert.ToString(row("SheetName")).Trim(),
            .Code = Convert.ToString(row("TblNoName")).Trim(),
            .MatchMode = matchMode,
            .Resolved = True
        }
    End Function

    ''' <summary>
    ''' Gives every row the same score and keeps the table's own order. Callers rely on the SQL
    ''' ORDER BY for ranking.
    ''' </summary>
    Private Shared Function BuildOptions(dt As DataTable, matchMode As String, baseScore As Decimal) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        For Each row As DataRow In dt.Rows
            result.Add(New VelratoSuggestionOption() With {
                .EntityType = "document_type",
                .EntityId = Convert.ToInt32(row("SheetID")),
                .Label = Convert.ToString(row("SheetName")).Trim(),
                .SecondaryLabel = Convert.ToString(row("SheetID")).Trim(),
                .Score = baseScore,
                .MatchMode = matchMode
            })
        Next
        Return result
    End Function
End Class
