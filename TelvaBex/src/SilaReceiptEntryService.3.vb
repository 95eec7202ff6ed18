' Database helpers for receipt entry: parameterized inserts and statements that run on the
' caller's connection and transaction, next-document-number derivation, and lookup of accounts and
' receipt sheets. Account resolution starts at ResolveLeafAccount, which cleans the user's term,
' checks whether it names a parent account, then searches leaf accounts (optionally limited by a
' side rule) and either settles on one account or returns suggestions with a message. The account
' queries go through SilaSqlExecutor.ExecuteLookup with active-row and permission fragments
' spliced into the SQL, and AccountFromRow or BuildAccountOptions turn their rows into results.
' Receipt sheets are fetched separately, filtered by permission, scored against the source text
' and ranked.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaReceiptEntryService

  ''' <summary>
  ''' Inserts one row using only the keys of values that are real columns of tableName; other keys
  ''' are dropped without error. When outputColumn is given and exists, the generated value of that
  ''' column is returned; otherwise the result is Nothing.
  ''' </summary>
  Private Shared Function InsertRow(
      ByVal con As SqlConnection,
      ByVal tx As SqlTransaction,
      ByVal tableName As String,
      ByVal values As IDictionary(Of String, Object),
      ByVal outputColumn As String) As Object
    ' The column set compares names case-insensitively, so a key "treeid" matches a column
    ' "TreeID".
    Dim columns = LoadColumns(con, tx, tableName)
    Dim names As New List(Of String)()
    Dim params As New List(Of SqlParameter)()
    Dim index As Integer = 0
    For Each pair As KeyValuePair(Of String, Object) In values
      If columns.Contains(pair.Key) Then
        ' Parameters are numbered by accepted column only, so they stay consecutive (@p0, @p1,
        ' ...) even when some keys are skipped.
        Dim p = "@p" & index.ToString(CultureInfo.InvariantCulture)
        names.Add("[" & pair.Key & "]")
        ' Nothing becomes DBNull.Value because ADO.NET does not send a parameter whose Value is
        ' Nothing.
        params.Add(New SqlParameter(p, If(pair.Value Is Nothing, DBNull.Value, pair.Value)))
        index += 1
      End If
    Next
    ' Fails when no key matched a column, since an INSERT with an empty column list is not valid
    ' SQL.
    If names.Count = 0 Then Throw New Exception("لا توجد حقول صالحة للحفظ في " & tableName & ".")
    ' In VB, Nothing <> "" is False, so both Nothing and "" mean no value is returned; a name that
    ' is not a column of the table also disables the output.
    Dim hasOutput = outputColumn <> "" AndAlso columns.Contains(outputColumn)
    ' The OUTPUT ... INTO a table variable followed by a SELECT is a form SQL Server accepts even
    ' on tables with enabled triggers, where OUTPUT straight to the client is rejected. The bigint
    ' column means the returned value arrives as a Long.
    Dim sql = If(hasOutput, "DECLARE @silaInsertedIds TABLE([ID] bigint); ", "") & "INSERT INTO [" & tableName & "] (" & String.Join(",", names.ToArray()) & ") "
    If hasOutput Then sql &= "OUTPUT INSERTED.[" & outputColumn.Replace("]", "]]") & "] INTO @silaInsertedIds([ID]) "
    sql &= "VALUES (" & String.Join(",", params.ConvertAll(Function(p) p.ParameterName).ToArray()) & ");"
    If hasOutput Then sql &= " SELECT [ID] FROM @silaInsertedIds;"
    Using cmd As New SqlCommand(sql, con, tx)
      For Each p In params : cmd.Parameters.Add(p) : Next
      If hasOutput Then
        ' ExecuteScalar reads the first column of the first row, which here is the single row
        ' returned by the final SELECT.
        Dim id = cmd.ExecuteScalar()
        If id Is Nothing OrElse id Is DBNull.Value Then Throw New Exception("تعذر توليد " & outputColumn & " من " & tableName & ".")
        Return id
      Else
        cmd.ExecuteNonQuery()
        Return Nothing
      End If
    End Using
  End Function

  ''' <summary>
  ''' Returns the column names of the table, matched on INFORMATION_SCHEMA.COLUMNS.TABLE_NAME only,
  ''' and throws when none are found. That covers a missing table and one whose columns cannot be
  ''' seen.
  ''' </summary>
  Private Shared Function LoadColumns(
      ByVal con As SqlConnection,
      ByVal tx As SqlTransaction,
      ByVal tableName As String) As HashSet(Of String)
    ' The name is passed through SafeSqlTableName, and the value it returns is both the one looked
    ' up and the one shown in the error message.
    Dim safe = SafeSqlTableName(tableName)
    Dim out As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name", con, tx)
      cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = safe})
      Using reader = cmd.ExecuteReader()
        Do While reader.Read()
          out.Add(Convert.ToString(reader("COLUMN_NAME"), CultureInfo.InvariantCulture))
        Loop
      End Using
    End Using
    If out.Count = 0 Then Throw New Exception("الجدول غير موجود أو لا يمكن قراءة حقوله: " & safe)
    Return out
  End Function

  ''' <summary>
  ''' Builds the next number for a document type from the most recent receipt of that type,
  ''' excluding the receipt identified by esalId so that a receipt being edited is not counted.
  ''' </summary>
  Private Shared Function GetNextDocumentNo(
      ByVal con As SqlConnection,
      ByVal tx As SqlTransaction,
      ByVal documentType As Integer,
      ByVal esalId As Integer) As String
    ' "Most recent" means the highest EsalID, not the highest DocumentNo.
    Using cmd As New SqlCommand("SELECT TOP(1) DocumentNo FROM TblEsal WHERE EsalID<>@esal_id AND DocumentType=@document_type ORDER BY EsalID DESC", con, tx)
      cmd.Parameters.Add(New SqlParameter("@esal_id", SqlDbType.Int) With {.Value = esalId})
      cmd.Parameters.Add(New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType})
      ' With no earlier receipt, ExecuteScalar returns Nothing, and Convert.ToString turns it into
      ' "". GetNextSerial then returns "", and that empty string is what NextOrClassic receives.
      Dim current = Convert.ToString(cmd.ExecuteScalar(), CultureInfo.InvariantCulture).Trim()
      Return VelratoDocumentNumbering.NextOrClassic(con, tx, documentType, GetNextSerial(current), Nothing)
    End Using
  End Function

  ''' <summary>
  ''' Increments the digits of a serial as one number, from the right, carrying past 9 and skipping
  ''' non-digit characters. For example "A19" gives "A20", "99" gives "100", and "9-9" gives "10-0".
  ''' A serial with no digits gets "1" in front, so "ABC" gives "1ABC".
  ''' </summary>
  Private Shared Function GetNextSerial(ByVal serial As String) As String
    Dim value = If(serial, "").Trim()
    If value = "" Then Return ""
    Dim chars = value.ToCharArray()
    For i = chars.Length - 1 To 0 Step -1
      If Char.IsDigit(chars(i)) Then
        ' GetDecimalDigitValue also accepts non-ASCII decimal digits such as Arabic-Indic ones.
        ' Subtracting 9 turns a 9 into the 0 of its own digit block, so the serial keeps its
        ' script.
        If CharUnicodeInfo.GetDecimalDigitValue(chars(i)) = 9 Then
          chars(i) = ChrW(AscW(chars(i)) - 9)
        Else
          chars(i) = ChrW(AscW(chars(i)) + 1)
          Return New String(chars)
        End If
      End If
    Next
    ' Reached only when every digit was 9 or there were no digits. The carry "1" is always an
    ' ASCII digit.
    Return "1" & New String(chars)
  End Function

  ''' <summary>
  ''' Runs a statement on the caller's connection and transaction. Null entries in parameters, and a
  ''' null array, are skipped.
  ''' </summary>
  Private Shared Sub ExecuteNonQuery(
      ByVal con As SqlConnection,
      ByVal tx As SqlTransaction,
      ByVal sql As String,
      ByVal ParamArray parameters() As SqlParameter)
    Using cmd As New SqlCommand(sql, con, tx)
      If parameters IsNot Nothing Then
        For Each p In parameters
          If p IsNot Nothing Then cmd.Parameters.Add(p)
        Next
      End If
      cmd.ExecuteNonQuery()
    End Using
  End Sub

  ''' <summary>
  ''' Resolves a free-text term to one leaf (analytic) account, or returns suggestions with a
  ''' message. An empty cleaned term gives an empty result, with no account, message or suggestions.
  ''' When rule is restricted, only accounts the rule allows can resolve; the draft and side are
  ''' used only to word the refusal.
  ''' </summary>
  Private Shared Function ResolveLeafAccount(
      ByVal term As String,
      ByVal suggestionEntityType As String,
      ByVal logContext As SilaAiLogContext,
      Optional ByVal rule As SilaReceiptSideRule = Nothing,
      Optional ByVal draft As VelratoReceiptEntryDraft = Nothing,
      Optional ByVal side As String = "") As SilaReceiptAccountResolution
    Dim result As New SilaReceiptAccountResolution()
    Dim clean = SilaTreeResolver.CleanNameTerm(term)
    If clean = "" Then Return result

    ' The exact lookup here is not limited to leaves so that a parent-account name can be caught
    ' and answered with its leaf children. An exact leaf match does not return here; it is found
    ' again by the searches below.
    Dim exact = FindAccount(clean, False, logContext)
    If exact IsNot Nothing AndAlso Not exact.IsLeaf Then
      result.Message = "هذا الحساب رئيسي، اختر حساباً تحليلياً."
      result.Suggestions = BuildAccountOptions(LoadChildAccounts(exact.TreeId, logContext), suggestionEntityType)
      Return result
    End If

    If rule IsNot Nothing AndAlso rule.Restricted Then
      Dim allowed = SearchLeafAccounts(clean, logContext, rule)
      If allowed.Rows.Count > 0 Then
        Dim pick = PickLeafCandidate(allowed, clean, suggestionEntityType)
        ' The allowed search is accepted only when it produced an account or suggestions.
        ' Otherwise the code moves on to explain why no allowed account fits.
        If pick.ResolvedAccount IsNot Nothing OrElse pick.Suggestions.Count > 0 Then Return pick
      End If
      ' A match that exists outside the rule is reported as a refusal rather than a missing
      ' account. The suggestions offered are the rule's own accounts, not the matches that were
      ' refused.
      Dim unrestricted = SearchLeafAccounts(clean, logContext)
      If unrestricted.Rows.Count > 0 Then
        Dim unrestrictedBest = AccountFromRow(unrestricted.Rows(0))
        ' A single exact name or number match is the account named in the refusal; otherwise the
        ' top-scored row is.
        Dim exactUnrestricted = PickSingleExactAccount(unrestricted, clean)
        If exactUnrestricted IsNot Nothing Then unrestrictedBest = exactUnrestricted
        result.Message = RuleRefusal(unrestrictedBest, rule, draft, side, logContext)
        If result.Message = "" Then result.Message = "«" & unrestrictedBest.TreeName & "» لا يقبله الدفتر في هذا الطرف."
        result.Suggestions = BuildAccountOptions(LoadRuleAccounts(rule, logContext), suggestionEntityType)
        Return result
      End If
      result.Message = DescribeMissingAccount(clean, logContext)
      result.Suggestions = BuildAccountOptions(LoadRuleAccounts(rule, logContext), suggestionEntityType)
      Return result
    End If

    ' With no rule, the outcome comes only from PickLeafCandidate. The missing-account message is
    ' added only when that returned neither an account nor suggestions, which happens when the
    ' search found no rows.
    result = PickLeafCandidate(SearchLeafAccounts(clean, logContext), clean, suggestionEntityType)
    If result.ResolvedAccount Is Nothing AndAlso result.Suggestions.Count = 0 Then
      result.Message = DescribeMissingAccount(clean, logContext)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Chooses an account from candidate rows in this order: a single exact match, then a lone
  ''' candidate, then (on web turns only) a clear scoring winner. Otherwise the whole table becomes
  ''' suggestions, which is an empty list when there are no candidates.
  ''' </summary>
  Private Shared Function PickLeafCandidate(
      ByVal candidates As DataTable,
      ByVal cleanTerm As String,
      ByVal suggestionEntityType As String) As SilaReceiptAccountResolution
    Dim result As New SilaReceiptAccountResolution()
    Dim exact = PickSingleExactAccount(candidates, cleanTerm)
    If exact IsNot Nothing Then
      result.ResolvedAccount = exact
      Return result
    End If
    If candidates.Rows.Count = 1 Then
      result.ResolvedAccount = AccountFromRow(candidates.Rows(0))
      Return result
    End If
    If SilaAssistantGateway.IsWebTurn Then
      Dim best = RankLeafCandidates(candidates, cleanTerm)
      If best IsNot Nothing Then
        result.ResolvedAccount = AccountFromRow(best)
        Return result
      End If
    End If
    result.Suggestions = BuildAccountOptions(candidates, suggestionEntityType)
    Return result
  End Function

  ''' <summary>
  ''' Normalizes a name and removes words matched by AccountKindWords, collapsing the leftover
  ''' spaces. If nothing is left, the normalized name is returned, so a name made only of such words
  ''' still has something to compare.
  ''' </summary>
  Private Shared Function StripAccountKindWords(ByVal value As String) As String
    Dim normalized = VelratoAgentEntityScoring.Normalize(value)
    Dim stripped = Regex.Replace(AccountKindWords.Replace(normalized, " "), "\s+", " ").Trim()
    If stripped <> "" Then Return stripped
    Return normalized
  End Function

  ''' <summary>
  ''' Picks a row only when the best score is at least 0.85 and beats the runner-up by at least 0.1.
  ''' For example, 0.92 against 0.80 picks the row, but 0.92 against 0.86 picks nothing.
  ''' </summary>
  Private Shared Function RankLeafCandidates(
      ByVal candidates As DataTable,
      ByVal term As String) As DataRow
    If candidates Is Nothing OrElse candidates.Rows.Count < 2 Then Return Nothing
    Dim statement = StripAccountKindWords(term)
    If statement = "" Then Return Nothing
    Dim best As DataRow = Nothing
    Dim bestScore As Decimal = 0D
    Dim secondScore As Decimal = 0D
    For Each row As DataRow In candidates.Rows
      Dim score = VelratoAgentEntityScoring.Score(statement, StripAccountKindWords(Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture)))
      ' A later row that ties the best score does not replace it, but it raises secondScore to the
      ' same value. The margin is then 0, so ties always give Nothing.
      If score > bestScore Then
        secondScore = bestScore
        bestScore = score
        best = row
      ElseIf score > secondScore Then
        secondScore = score
      End If
    Next
    If best IsNot Nothing AndAlso bestScore >= 0.85D AndAlso (bestScore - secondScore) >= 0.1D Then Return best
    Return Nothing
  End Function

  ''' <summary>
  ''' Returns an account only when exactly one row matches the term exactly: by name ignoring case,
  ''' by normalized name, or by account number. Two or more exact matches count as ambiguous and
  ''' return Nothing.
  ''' </summary>
  Private Shared Function PickSingleExactAccount(
      ByVal candidates As DataTable,
      ByVal term As String) As SilaReceiptAccountInfo
    If candidates Is Nothing OrElse candidates.Rows.Count = 0 Then Return Nothing
    Dim cleanTerm = If(term, "").Trim()
    If cleanTerm = "" Then Return Nothing
    Dim exactRows As New List(Of DataRow)()
    Dim normalizedTerm = VelratoAgentEntityScoring.Normalize(cleanTerm)

    For Each row As DataRow In candidates.Rows
      Dim treeName = Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture).Trim()
      Dim treeNum = Convert.ToString(row("TreeNum"), CultureInfo.InvariantCulture).Trim()
      If String.Equals(treeName, cleanTerm, StringComparison.OrdinalIgnoreCase) OrElse
         (normalizedTerm <> "" AndAlso String.Equals(VelratoAgentEntityScoring.Normalize(treeName), normalizedTerm, StringComparison.Ordinal)) OrElse
         String.Equals(treeNum, cleanTerm, StringComparison.OrdinalIgnoreCase) Then exactRows.Add(row)
    Next

    If exactRows.Count = 1 Then Return AccountFromRow(exactRows(0))
    Return Nothing
  End Function

  ''' <summary>
  ''' Returns up to 20 active, permitted leaf accounts (those with no active children) whose name or
  ''' number contains the term. Rows are scored 1.00 for an equal match, 0.95 for a prefix and 0.75
  ''' for a contains match, and ordered by score, then name, then number.
  ''' </summary>
  Private Shared Function SearchLeafAccounts(
      ByVal term As String,
      ByVal logContext As SilaAiLogContext,
      Optional ByVal rule As SilaReceiptSideRule = Nothing) As DataTable
    Dim treeActive = ActiveRowPredicate("TblTree", "t")
    Dim treeChildActive = ActiveRowPredicate("TblTree", "child")
    ' The name comparisons run both the column and @term through SqlNameExpr so they are compared
    ' in the same form. Number comparisons use the raw @term.
    Dim rowExpr = SilaTreeResolver.SqlNameExpr("t.TreeName")
    Dim termExpr = SilaTreeResolver.SqlNameExpr("@term")
    Return SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 20
  t.TreeID,
  t.TreeName,
  t.TreeNum,
  ISNULL(t.IsMa, 0) AS IsMa,
  ISNULL(t.IsDa, 0) AS IsDa,
  CAST(CASE
    WHEN " & rowExpr & " = " & termExpr & " OR CONVERT(NVARCHAR(100), t.TreeNum) = @term THEN 1.00
    WHEN " & rowExpr & " LIKE " & termExpr & " + N'%' OR CONVERT(NVARCHAR(100), t.TreeNum) LIKE @term + N'%' THEN 0.95
    WHEN " & rowExpr & " LIKE N'%' + " & termExpr & " + N'%' OR CONVERT(NVARCHAR(100), t.TreeNum) LIKE N'%' + @term + N'%' THEN 0.75
    ELSE 0.25
  END AS DECIMAL(10,4)) AS MatchScore
FROM TblTree t
WHERE " & treeActive & "
  " & TreePermissionClause("t", logContext) & RuleClause(rule, "t") & "
  AND (" & rowExpr & " LIKE N'%' + " & termExpr & " + N'%' OR CONVERT(NVARCHAR(100), t.TreeNum) LIKE N'%' + @term + N'%')
  AND NOT EXISTS (
    SELECT 1 FROM TblTree child
    WHERE child.TreeParentID = t.TreeID
      AND " & treeChildActive & "
  )
ORDER BY MatchScore DESC, t.TreeName, t.TreeNum",
      New SqlParameter() {
        New SqlParameter("@term", SqlDbType.NVarChar, 300) With {.Value = term}
      }, logContext)
  End Function

  ''' <summary>
  ''' Lists up to 20 direct children of parentId that are themselves leaves, each with a fixed score
  ''' of 0.90. A child that has active children of its own is left out, so a parent whose children
  ''' are all parents yields an empty list.
  ''' </summary>
  Private Shared Function LoadChildAccounts(
      ByVal parentId As Integer,
      ByVal logContext As SilaAiLogContext) As DataTable
    Dim treeActive = ActiveRowPredicate("TblTree", "t")
    Dim treeChildActive = ActiveRowPredicate("TblTree", "child")
    Return SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 20
  t.TreeID,
  t.TreeName,
  t.TreeNum,
  ISNULL(t.IsMa, 0) AS IsMa,
  ISNULL(t.IsDa, 0) AS IsDa,
  CAST(0.90 AS DECIMAL(10,4)) AS MatchScore
FROM TblTree t
WHERE " & treeActive & "
  " & TreePermissionClause("t", logContext) & "
  AND t.TreeParentID = @parent_id
  AND NOT EXISTS (
    SELECT 1 FROM TblTree child
    WHERE child.TreeParentID = t.TreeID
      AND " & treeChildActive & "
  )
ORDER BY t.TreeName, t.TreeNum",
      New SqlParameter() {
        New SqlParameter("@parent_id", SqlDbType.Int) With {.Value = parentId}
      }, logContext)
  End Function

  ''' <summary>
  ''' Finds one active, permitted account whose name or number equals the term, computing IsLeaf
  ''' from its active children. When several accounts match, the first by name is returned. leafOnly
  ''' adds the same no-active-child filter used by the leaf searches.
  ''' </summary>
  Private Shared Function FindAccount(
      ByVal term As String,
      ByVal leafOnly As Boolean,
      ByVal logContext As SilaAiLogContext) As SilaReceiptAccountInfo
    Dim leafSql = ""
    If leafOnly Then
      leafSql = " AND NOT EXISTS (SELECT 1 FROM TblTree child WHERE child.TreeParentID=t.TreeID AND " &
        ActiveRowPredicate("TblTree", "child") & ")"
    End If
    Dim treeActive = ActiveRowPredicate("TblTree", "t")
    Dim treeChildActive = ActiveRowPredicate("TblTree", "child")
    Dim dt = SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 1
  t.TreeID,
  t.TreeName,
  t.TreeNum,
  ISNULL(t.IsMa, 0) AS IsMa,
  ISNULL(t.IsDa, 0) AS IsDa,
  CASE WHEN EXISTS (SELECT 1 FROM TblTree child WHERE child.TreeParentID=t.TreeID AND " & treeChildActive & ") THEN 0 ELSE 1 END AS IsLeaf,
  CAST(1.0 AS DECIMAL(10,4)) AS MatchScore
FROM TblTree t
WHERE " & treeActive & "
  " & TreePermissionClause("t", logContext) & "
  AND (" & SilaTreeResolver.SqlNameExpr("t.TreeName") & " = " & SilaTreeResolver.SqlNameExpr("@term") & " OR CONVERT(NVARCHAR(100), t.TreeNum) = @term)" & leafSql & "
ORDER BY t.TreeName",
      New SqlParameter() {
        New SqlParameter("@term", SqlDbType.NVarChar, 300) With {.Value = term}
      }, logContext)
    If dt.Rows.Count = 0 Then Return Nothing
    Return AccountFromRow(dt.Rows(0))
  End Function

  ''' <summary>
  ''' Loads one account by id with the same active and permission filters. Nothing is returned when
  ''' the account is inactive or hidden from the user, not only when the id does not exist.
  ''' </summary>
  Private Shared Function LoadAccountById(
      ByVal treeId As Integer,
      ByVal logContext As SilaAiLogContext) As SilaReceiptAccountInfo
    Dim treeActive = ActiveRowPredicate("TblTree", "t")
    Dim treeChildActive = ActiveRowPredicate("TblTree", "child")
    Dim dt = SilaSqlExecutor.ExecuteLookup(
"SELECT TOP 1
  t.TreeID,
  t.TreeName,
  t.TreeNum,
  ISNULL(t.IsMa, 0) AS IsMa,
  ISNULL(t.IsDa, 0) AS IsDa,
  CASE WHEN EXISTS (SELECT 1 FROM TblTree child WHERE child.TreeParentID=t.TreeID AND " & treeChildActive & ") THEN 0 ELSE 1 END AS IsLeaf,
  CAST(1.0 AS DECIMAL(10,4)) AS MatchScore
FROM TblTree t
WHERE " & treeActive & "
  " & TreePermissionClause("t", logContext) & "
  AND t.TreeID = @tree_id",
      New SqlParameter() {
        New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}
      }, logContext)
    If dt.Rows.Count = 0 Then Return Nothing
    Return AccountFromRow(dt.Rows(0))
  End Function

  Private Shared Function AccountFromRow(ByVal row As DataRow) As SilaReceiptAccountInfo
    Dim account As New SilaReceiptAccountInfo()
    account.TreeId = Convert.ToInt32(row("TreeID"), CultureInfo.InvariantCulture)
    account.TreeName = SilaTreeResolver.OneLine(Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture))
    account.TreeNum = Convert.ToString(row("TreeNum"), CultureInfo.InvariantCulture).Trim()
    account.IsMa = Convert.ToInt32(row("IsMa"), CultureInfo.InvariantCulture) <> 0
    account.IsDa = Convert.ToInt32(row("IsDa"), CultureInfo.InvariantCulture) <> 0
    ' IsLeaf defaults to True when the query has no IsLeaf column. Rows from SearchLeafAccounts
    ' and LoadChildAccounts have no such column but are already filtered to leaves.
    If row.Table.Columns.Contains("IsLeaf") Then account.IsLeaf = Convert.ToInt32(row("IsLeaf"), CultureInfo.InvariantCulture) <> 0 Else account.IsLeaf = True
    Return account
  End Function

  ''' <summary>
  ''' Turns account rows into suggestion options. Rows without MatchScore get 0.75, the
  ''' contains-match score, and every option is tagged "contains" whatever its real match tier. A
  ''' null table gives an empty list.
  ''' </summary>
  Private Shared Function BuildAccountOptions(
      ByVal dt As DataTable,
      ByVal entityType As String) As List(Of VelratoSuggestionOption)
    Dim result As New List(Of VelratoSuggestionOption)()
    If dt Is Nothing Then Return result
    For Each row As DataRow In dt.Rows
      result.Add(New VelratoSuggestionOption() With {
        .EntityType = entityType,
        .EntityId = Convert.ToInt32(row("TreeID"), CultureInfo.InvariantCulture),
        .Label = SilaTreeResolver.OneLine(Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture)),
        .SecondaryLabel = Convert.ToString(row("TreeNum"), CultureInfo.InvariantCulture).Trim(),
        .Score = If(row.Table.Columns.Contains("MatchScore"), Convert.ToDecimal(row("MatchScore"), CultureInfo.InvariantCulture), 0.75D),
        .MatchMode = "contains"
      })
    Next
    Return result
  End Function

  ''' <summary>
  ''' Offers up to 20 receipt-like sheets ranked against sourceText. Up to 50 sheets are fetched by
  ''' name or table-name keywords, the list is cut down to those the user may see, and each is
  ''' scored by text similarity.
  ''' </summary>
  Private Shared Function SearchReceiptSheets(
      ByVal sourceText As String,
      ByVal logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
    Dim sheetActive = ActiveRowPredicate("TblSheet", "s")
    Dim dt = SilaSqlExecutor.ExecuteLookup(
     "SELECT TOP 50" & vbLf & "  s.SheetID,
  s.SheetName,
  s.DocumentType,
  s.TblNoName
FROM TblSheet s
WHERE " & sheetActive & "
  AND (s.TblNoName LIKE N'%Esal%' OR s.SheetName LIKE N'%إيصال%' OR s.SheetName LIKE N'%ايصال%' OR s.SheetName LIKE N'%قبض%' OR s.SheetName LIKE N'%دفع%' OR s.SheetName LIKE N'%تسوية%')
ORDER BY s.SheetName, s.SheetID",
      New SqlParameter() {}, logContext)

    dt = SilaPermissionService.FilterSheetRows(dt, logContext)
    Dim result As New List(Of VelratoSuggestionOption)()
    Dim normalizedSource = NormalizeForMatch(sourceText)
    For Each row As DataRow In dt.Rows
      Dim sheetName = Convert.ToString(row("SheetName"), CultureInfo.InvariantCulture).Trim()
      Dim tableName = Convert.ToString(row("TblNoName"), CultureInfo.InvariantCulture).Trim()
      Dim score = VelratoCanonicalTerms.SimilarityScore(normalizedSource, NormalizeForMatch(sheetName))

      ' When the text and the sheet name share one of these keywords, the score is raised to at
      ' least 0.95. For example, a similarity of 0.40 becomes 0.95. Math.Max means a higher
      ' similarity is never lowered.
      If normalizedSource.Contains("قبض") AndAlso NormalizeForMatch(sheetName).Contains("قبض") Then
        score = Math.Max(score, 0.95D)
      End If
      If normalizedSource.Contains("دفع") AndAlso NormalizeForMatch(sheetName).Contains("دفع") Then
        score = Math.Max(score, 0.95D)
      End If
      If normalizedSource.Contains("تسويه") AndAlso NormalizeForMatch(sheetName).Contains("تسويه") Then
        score = Math.Max(score, 0.95D)
      End If

      result.Add(New VelratoSuggestionOption() With {
        .EntityType = PendingSheet,
        .EntityId = Convert.ToInt32(row("SheetID"), CultureInfo.InvariantCulture),
        .Label = sheetName,
        .SecondaryLabel = Convert.ToString(row("SheetID"), CultureInfo.InvariantCulture),
        .Score = score,
        .MatchMode = "approximate_receipt"
      })
    Next
    ' Sorts by descending score, treating a missing score as 0, then by label ignoring case, so
    ' equal scores come out in a stable order before the list is cut to 20.
    result.Sort(Function(a, b)
                  Dim byScore = b.Score.GetValueOrDefault().CompareTo(a.Score.GetValueOrDefault())
                  If byScore <> 0 Then Return byScore
                  Return String.Compare(a.Label, b.Label, StringComparison.OrdinalIgnoreCase)
                End Function)
    If result.Count > 20 Then result.RemoveRange(20, result.Count - 20)
    Return result
  End Function

End Class
