' Reads the chart of accounts from dbo.TblTree and gathers anchor accounts from static roots,
' sheet roots, confirmed financial-statement mappings and sub-ledger controls. It passes them to
' VelratoAccountClassifier, which suggests a class for each account. ApplyAuto writes those
' suggestions back in chunked UPDATE statements inside one transaction, and SaveManual stores one
' user-chosen class with the manual flag set. ResolveClassFor answers single-account lookups by
' walking up the parent chain for a stored class, falling back to a full suggestion run, and
' caches both per connection string. Each write clears that shared cache so later lookups read the
' database again.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Has only shared members; the private constructor stops instances from being created.
''' </summary>
Public NotInheritable Class SilaAccountClassService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maximum rows per VALUES list in one UPDATE; for example, 1,234 pending updates become three
    ''' statements of 500, 500 and 234 rows.
    ''' </summary>
    Private Const ChunkSize As Integer = 500
    ''' <summary>
    ''' Guards the three cache fields below, which are read and replaced together.
    ''' </summary>
    Private Shared ReadOnly CacheSync As New Object
    ''' <summary>
    ''' Connection string that the cached dictionaries belong to; the empty value marks a cache that
    ''' has just been cleared.
    ''' </summary>
    Private Shared _cacheConnection As String = ""
    ''' <summary>
    ''' TreeID to resolved class, with empty results cached as well; it is replaced rather than
    ''' cleared so lookups still running can tell that the cache moved on.
    ''' </summary>
    Private Shared _resolved As New Dictionary(Of Long, String)
    ''' <summary>
    ''' TreeID to suggested class from one full SuggestCore run; it stays Nothing until a lookup
    ''' first needs a suggestion.
    ''' </summary>
    Private Shared _suggested As Dictionary(Of Long, String)

    ''' <summary>
    ''' Any failure while opening or querying returns False, so callers cannot tell missing columns
    ''' from an unreachable server.
    ''' </summary>
    Public Shared Function SchemaReady(cs As String) As Boolean
        Try
            Using c As New SqlConnection(cs)
                c.Open()
                Return HasColumns(c)
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Shared Function HasColumns(connection As SqlConnection) As Boolean
        ' COL_LENGTH gives NULL when the table or the column is absent, and both class columns
        ' must exist to return 1.
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblTree',N'AccountClass') IS NULL OR COL_LENGTH(N'dbo.TblTree',N'AccountClassManual') IS NULL THEN 0 ELSE 1 END", connection)
            Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    Public Shared Function Suggest(cs As String) As List(Of VelratoAccountClassSuggestionRow)
        Using c As New SqlConnection(cs)
            c.Open()
            Return SuggestCore(c)
        End Using
    End Function

    Private Shared Function SuggestCore(connection As SqlConnection) As List(Of VelratoAccountClassSuggestionRow)
        ' Without the class columns the query selects a literal empty class and a manual flag of
        ' 0, so suggestions still work on databases lacking them.
        Dim schema = HasColumns(connection)
        Dim request As New SilaAccountClassRequest With {.ChartMode = ChartMode(connection)}
        Dim rows As New List(Of VelratoAccountClassSuggestionRow)
        Dim names As New Dictionary(Of Long, String)
        ' Deleted rows (Del=1) are left out; NULL IsMa and IsDa default to 1 and other NULLs
        ' become empty text or 0.
        Using tree As New SqlCommand("SELECT TreeID,ISNULL(TreeParentID,0) TreeParentID,ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName,ISNULL(TreeType,N'') TreeType,ISNULL(TreeLevel,0) TreeLevel,ISNULL(IsMa,1) IsMa,ISNULL(IsDa,1) IsDa," & If(schema, "ISNULL(AccountClass,N'') AccountClass,CONVERT(int,ISNULL(AccountClassManual,0)) AccountClassManual ", "N'' AccountClass,0 AccountClassManual ") & "FROM dbo.TblTree WHERE ISNULL(Del,0)<>1 ORDER BY TreeID", connection)
            tree.CommandTimeout = 120
            Using r = tree.ExecuteReader()
                While r.Read()
                    Dim input As New SilaAccountClassInput With {
                        .TreeID = ToLong(r("TreeID")),
                        .TreeParentID = ToLong(r("TreeParentID")),
                        .TreeNum = Convert.ToString(r("TreeNum"), CultureInfo.InvariantCulture).Trim(),
                        .TreeName = Convert.ToString(r("TreeName"), CultureInfo.InvariantCulture).Trim(),
                        .TreeType = Convert.ToString(r("TreeType"), CultureInfo.InvariantCulture).Trim(),
                        .IsMa = ToLong(r("IsMa")) <> 0,
                        .IsDa = ToLong(r("IsDa")) <> 0,
                        .StoredClass = VelratoAccountClassifier.Normalize(Convert.ToString(r("AccountClass"), CultureInfo.InvariantCulture)),
                        .StoredManual = ToLong(r("AccountClassManual")) <> 0
                    }
                    request.Accounts.Add(input)
                    ' Names by TreeID, used later to help map financial-statement codes; a
                    ' repeated TreeID keeps its last name.
                    names(input.TreeID) = input.TreeName
                    rows.Add(New VelratoAccountClassSuggestionRow With {.TreeID = input.TreeID, .TreeParentID = input.TreeParentID, .TreeNum = input.TreeNum, .TreeName = input.TreeName, .TreeLevel = CInt(ToLong(r("TreeLevel"))), .StoredClass = input.StoredClass, .StoredManual = input.StoredManual})
                End While
            End Using
        End Using
        ' Every anchor source is added before Classify runs, because Classify sees the whole
        ' request only once.
        AddStaticAnchors(connection, request)
        AddSheetAnchors(connection, request)
        AddFinancialMapAnchors(connection, request, names)
        AddSubLedgerAnchors(connection, request)
        Dim results = VelratoAccountClassifier.Classify(request)
        For Each row In rows
            Dim s As SilaAccountClassSuggestion = Nothing
            ' Rows with no classifier result keep whatever SuggestedClass and Source the row type
            ' starts with.
            If results.TryGetValue(row.TreeID, s) Then
                row.SuggestedClass = s.Code
                row.Source = s.Source
            End If
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Returns 2 when the setting column is missing, no row matches, the value is NULL or the query
    ''' fails; otherwise it returns the first row by IDNumber whose ProgGroupNo is 0 or NULL.
    ''' </summary>
    Private Shared Function ChartMode(connection As SqlConnection) As Integer
        Try
            Using cmd As New SqlCommand("IF COL_LENGTH(N'dbo.TblProgSetting',N'TreeType') IS NULL SELECT 2 ELSE SELECT TOP(1) CONVERT(int,ISNULL(TreeType,2)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection)
                Dim value = cmd.ExecuteScalar()
                If value Is Nothing OrElse IsDBNull(value) Then Return 2
                Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
            End Using
        Catch
            Return 2
        End Try
    End Function

    ''' <summary>
    ''' Returns the candidates, in their own order, that exist on dbo.&lt;table&gt;, matched
    ''' case-insensitively; a missing table yields an empty list because OBJECT_ID returns NULL.
    ''' </summary>
    Private Shared Function ExistingColumns(connection As SqlConnection, table As String, candidates As IEnumerable(Of String)) As List(Of String)
        Dim existing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(@table)", connection)
            cmd.Parameters.Add("@table", SqlDbType.NVarChar, 256).Value = "dbo." & table
            Using r = cmd.ExecuteReader()
                While r.Read()
                    existing.Add(Convert.ToString(r(0), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        Return candidates.Where(Function(column) existing.Contains(column)).ToList()
    End Function

    Private Shared Sub AddStaticAnchors(connection As SqlConnection, request As SilaAccountClassRequest)
        Dim mapping = VelratoAccountClassifier.StaticRootCodes

        ' Use the latest row currently present.
        Dim columns = ExistingColumns(connection, "TblTreeStatic", mapping.Keys)
        If columns.Count = 0 Then Return

        ' The column names come from the classifier's keys and were confirmed in sys.columns
        ' before being bracketed into the SQL. Only the row with the highest IDNumber is read.
        Using cmd As New SqlCommand("SELECT TOP(1) " & String.Join(",", columns.Select(Function(c) "CONVERT(bigint,ISNULL([" & c & "],0)) [" & c & "]")) & " FROM dbo.TblTreeStatic ORDER BY IDNumber DESC", connection)
            Using r = cmd.ExecuteReader()
                If r.Read() Then
                    For Each oldColumn In mapping.Keys
                        ' Keys that are absent from the table are skipped, using the same
                        ' case-insensitive matching as ExistingColumns.
                        If Not columns.Contains(oldColumn, StringComparer.OrdinalIgnoreCase) Then Continue For
                        Dim treeId = ToLong(r(oldColumn))
                        ' NULLs were turned into 0 in SQL, so any non-positive id means the root
                        ' is not set.
                        If treeId > 0 Then request.Anchors.Add(New SilaAccountClassAnchor With {.TreeID = treeId, .Code = mapping(oldColumn), .Source = SilaAccountClassSource.StaticRoot})
                    Next
                End If
            End Using
        End Using
    End Sub

    Private Shared Sub AddSheetAnchors(connection As SqlConnection, request As SilaAccountClassRequest)
        Dim mapping = VelratoAccountClassifier.SheetRootCodes
        Dim columns = ExistingColumns(connection, "TblSheet", mapping.Keys)
        If columns.Count = 0 Then Return

        ' Unlike the static table, every TblSheet row is read, so several sheets can each add
        ' anchors, including repeats for the same TreeID.
        Using cmd As New SqlCommand("SELECT " & String.Join(",", columns.Select(Function(c) "CONVERT(bigint,ISNULL([" & c & "],0)) [" & c & "]")) & " FROM dbo.TblSheet", connection)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    For Each oldColumn In columns
                        Dim treeId = ToLong(r(oldColumn))
                        If treeId > 0 Then request.Anchors.Add(New SilaAccountClassAnchor With {.TreeID = treeId, .Code = mapping(oldColumn), .Source = SilaAccountClassSource.SheetRoot})
                    Next
                End While
            End Using
        End Using
    End Sub

    Private Shared Sub AddFinancialMapAnchors(connection As SqlConnection, request As SilaAccountClassRequest, names As Dictionary(Of Long, String))
        ' When the table is missing, the IF batch returns no result set, so FieldCount is 0 below
        ' and no anchors are added. Only confirmed, non-deleted mappings count.
        Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.TblFinancialStatementAccountMap',N'U') IS NOT NULL SELECT TreeID,ISNULL(PositionCode,N'') PositionCode,ISNULL(PerformanceCode,N'') PerformanceCode FROM dbo.TblFinancialStatementAccountMap WHERE ISNULL(IsConfirmed,0)=1 AND ISNULL(Del,0)=0", connection)
            Using r = cmd.ExecuteReader()
                If r.FieldCount = 0 Then Return
                While r.Read()
                    Dim treeId = ToLong(r("TreeID"))
                    Dim name As String = ""
                    ' On a miss (an id absent from the loaded tree), TryGetValue resets name to
                    ' Nothing, so FinancialMapCode can receive Nothing instead of empty text.
                    names.TryGetValue(treeId, name)
                    Dim code = VelratoAccountClassifier.FinancialMapCode(Convert.ToString(r("PositionCode"), CultureInfo.InvariantCulture), Convert.ToString(r("PerformanceCode"), CultureInfo.InvariantCulture), name)
                    ' An empty code means the position and performance codes did not map to any
                    ' class.
                    If code.Length = 0 Then Continue While
                    request.Anchors.Add(New SilaAccountClassAnchor With {.TreeID = treeId, .Code = code, .Source = SilaAccountClassSource.FinancialMap})
                End While
            End Using
        End Using
    End Sub

    Private Shared Sub AddSubLedgerAnchors(connection As SqlConnection, request As SilaAccountClassRequest)
        ' Custom party types are loaded once and then searched for each row whose party type has
        ' no built-in class.
        Dim types = SilaSubLedgerControlService.LoadCustomTypes(connection)
        Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NOT NULL SELECT TreeID,ISNULL(PartyType,N'') PartyType FROM dbo.TblSubLedgerControl WHERE ISNULL(Del,0)=0", connection)
            Using r = cmd.ExecuteReader()
                If r.FieldCount = 0 Then Return
                While r.Read()
                    Dim partyType = Convert.ToString(r("PartyType"), CultureInfo.InvariantCulture)
                    ' The built-in mapping is tried first. A custom profile, matched
                    ' case-insensitively on Code, supplies the class only when the built-in result
                    ' is empty.
                    Dim code = VelratoAccountClassifier.SubLedgerCode(partyType)
                    If code.Length = 0 Then
                        Dim profile = types.FirstOrDefault(Function(t) String.Equals(t.Code, partyType, StringComparison.OrdinalIgnoreCase))
                        If profile IsNot Nothing Then code = profile.ClassCode
                    End If
                    If code.Length = 0 Then Continue While
                    request.Anchors.Add(New SilaAccountClassAnchor With {.TreeID = ToLong(r("TreeID")), .Code = code, .Source = SilaAccountClassSource.SubLedger})
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Counts every account as Suggested or Unclassified, then counts the skipped manual rows and
    ''' the rows the database actually changed.
    ''' </summary>
    Public Shared Function ApplyAuto(cs As String, overwriteManual As Boolean, user As Long) As VelratoAccountClassApplyResult
        Dim result As New VelratoAccountClassApplyResult
        Using c As New SqlConnection(cs)
            c.Open()
            If Not HasColumns(c) Then
                result.SchemaMissing = True
                Return result
            End If

            ' Suggestions are computed on the same connection before the transaction begins, so
            ' those reads run outside it.
            Dim rows = SuggestCore(c)
            Dim updates As New List(Of VelratoAccountClassSuggestionRow)
            For Each row In rows
                If row.SuggestedClass.Length > 0 Then result.Suggested += 1 Else result.Unclassified += 1
                ' A manual row is skipped unless overwriteManual is set. With it set, the row is
                ' queued even when the stored class equals the suggestion, and the SQL filter
                ' drops it. A non-manual row is queued only when its stored class differs
                ' ordinally from the suggestion.
                If row.StoredManual AndAlso Not overwriteManual Then
                    result.SkippedManual += 1
                ElseIf row.StoredManual AndAlso overwriteManual Then
                    updates.Add(row)
                ElseIf Not String.Equals(row.StoredClass, row.SuggestedClass, StringComparison.Ordinal) Then
                    updates.Add(row)
                End If
            Next

            Using transaction = c.BeginTransaction(IsolationLevel.ReadCommitted)
                ' Steps through the queue by ChunkSize; an empty queue runs no statement and
                ' commits an empty transaction.
                For offset = 0 To updates.Count - 1 Step ChunkSize
                    Dim chunk = updates.Skip(offset).Take(ChunkSize).ToList()
                    Dim values As New Text.StringBuilder
                    For Each row In chunk
                        If values.Length > 0 Then values.Append(","c)
                        ' An empty normalized code is written as NULL, which clears the stored
                        ' class. Single quotes are doubled, and TreeID is formatted with the
                        ' invariant culture.
                        Dim code = VelratoAccountClassifier.Normalize(row.SuggestedClass)
                        values.Append("(").Append(row.TreeID.ToString(CultureInfo.InvariantCulture)).Append(",").Append(If(code.Length = 0, "NULL", "N'" & code.Replace("'", "''") & "'")).Append(")")
                    Next
                    ' The WHERE clause checks the manual flag again against the live row, so a row
                    ' marked manual after SuggestCore is kept unless @overwrite is set. A NULL
                    ' AccountClassManual fails "=0", so such rows change only under overwrite.
                    ' Rows already holding the code are not touched, so Updated counts real
                    ' changes.
                    Using cmd As New SqlCommand("UPDATE t SET AccountClass=v.Code,AccountClassManual=0 FROM dbo.TblTree t JOIN (VALUES " & values.ToString() & ") v(TreeID,Code) ON v.TreeID=t.TreeID WHERE (t.AccountClassManual=0 OR @overwrite=1) AND ISNULL(t.AccountClass,N'')<>ISNULL(v.Code,N'')", c, transaction)
                        cmd.Parameters.Add("@overwrite", SqlDbType.Bit).Value = overwriteManual
                        cmd.CommandTimeout = 300
                        result.Updated += cmd.ExecuteNonQuery()
                    End Using
                Next
                ' All chunks commit together; an exception before this line disposes the
                ' transaction and rolls every chunk back.
                transaction.Commit()
            End Using
        End Using
        ClearCache()
        Return result
    End Function

    ''' <summary>
    ''' A blank code clears the class and the manual flag, and an unrecognised non-blank code
    ''' throws. It returns False for a non-positive id or missing columns, and True even when no row
    ''' has that TreeID.
    ''' </summary>
    Public Shared Function SaveManual(cs As String, treeId As Long, code As String, user As Long) As Boolean
        If treeId <= 0 Then Return False
        Dim normalized = VelratoAccountClassifier.Normalize(code)
        If Not String.IsNullOrWhiteSpace(code) AndAlso normalized.Length = 0 Then Throw New ArgumentException("تصنيف غير معروف.")
        Using c As New SqlConnection(cs)
            c.Open()
            If Not HasColumns(c) Then Return False
            Using cmd As New SqlCommand("UPDATE dbo.TblTree SET AccountClass=@code,AccountClassManual=@manual WHERE TreeID=@id", c)
                cmd.Parameters.Add("@code", SqlDbType.NVarChar, 40).Value = If(normalized.Length <> 0, CObj(normalized), DBNull.Value)
                cmd.Parameters.Add("@manual", SqlDbType.Bit).Value = normalized.Length > 0
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = treeId
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ClearCache()
        Return True
    End Function

    ''' <summary>
    ''' New dictionaries are assigned instead of clearing the old ones, so lookups holding the old
    ''' reference see it is no longer current and do not write into the new cache.
    ''' </summary>
    Public Shared Sub ClearCache()
        SyncLock CacheSync
            _resolved = New Dictionary(Of Long, String)
            _suggested = Nothing
            _cacheConnection = ""
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns empty when the default connection string cannot be resolved.
    ''' </summary>
    Public Shared Function ResolveClass(treeId As Long) As String
        Dim cs As String
        Try
            cs = VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
        Catch
            Return ""
        End Try
        Return ResolveClassFor(cs, treeId)
    End Function

    Public Shared Function ResolveClassFor(cs As String, treeId As Long) As String
        If treeId <= 0 OrElse String.IsNullOrWhiteSpace(cs) Then Return ""
        Dim cache As Dictionary(Of Long, String)
        SyncLock CacheSync
            ' Switching to a different connection string throws away everything cached for the
            ' previous one.
            If Not String.Equals(_cacheConnection, cs, StringComparison.Ordinal) Then
                _resolved = New Dictionary(Of Long, String)
                _suggested = Nothing
                _cacheConnection = cs
            End If
            ' The captured reference lets the write-back below detect a ClearCache or a connection
            ' switch made while the database work ran unlocked.
            cache = _resolved
            Dim value As String = Nothing
            If _resolved.TryGetValue(treeId, value) Then Return value
        End SyncLock

        Dim result = ""
        Try
            Using c As New SqlConnection(cs)
                c.Open()
                If HasColumns(c) Then
                    ' The recursive CTE climbs from the account through its parents for at most 12
                    ' levels and returns the nearest non-empty class. For example, account 50 with
                    ' no class under parent 10 classed X gives depth 0 empty and depth 1 X, so the
                    ' result is X.
                    Using cmd As New SqlCommand(";WITH Chain AS (SELECT TreeID,TreeParentID,AccountClass,0 Depth FROM dbo.TblTree WHERE TreeID=@id UNION ALL SELECT p.TreeID,p.TreeParentID,p.AccountClass,c.Depth+1 FROM dbo.TblTree p JOIN Chain c ON p.TreeID=c.TreeParentID WHERE c.Depth<12 AND ISNULL(c.TreeParentID,0)>0) SELECT TOP(1) AccountClass FROM Chain WHERE ISNULL(AccountClass,N'')<>N'' ORDER BY Depth OPTION(MAXRECURSION 12)", c)
                        cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = treeId
                        Dim value = cmd.ExecuteScalar()
                        If value IsNot Nothing AndAlso Not IsDBNull(value) Then result = VelratoAccountClassifier.Normalize(Convert.ToString(value, CultureInfo.InvariantCulture))
                    End Using
                End If
                ' Falls back to the suggestion when no account in the chain has a stored class or
                ' the class columns are missing.
                If result.Length = 0 Then result = SuggestedFor(c, cs, treeId)
            End Using
        Catch
            ' Failures return empty without caching, so the next call tries the database again.
            Return ""
        End Try

        SyncLock CacheSync
            ' Empty results are cached too, but only while the captured dictionary is still the
            ' current one.
            If String.Equals(_cacheConnection, cs, StringComparison.Ordinal) AndAlso cache Is _resolved Then _resolved(treeId) = result
        End SyncLock
        Return result
    End Function

    ''' <summary>
    ''' Builds the full suggestion map at most once per cache generation, then reuses it for every
    ''' later miss on the same connection string.
    ''' </summary>
    Private Shared Function SuggestedFor(connection As SqlConnection, cs As String, treeId As Long) As String
        Dim map As Dictionary(Of Long, String) = Nothing
        Dim cache As Dictionary(Of Long, String)
        SyncLock CacheSync
            If String.Equals(_cacheConnection, cs, StringComparison.Ordinal) Then map = _suggested
            cache = _resolved
        End SyncLock
        If map Is Nothing Then
            map = SuggestCore(connection).ToDictionary(Function(row) row.TreeID, Function(row) row.SuggestedClass)
            SyncLock CacheSync
                ' The map is kept only if no clear or connection switch happened during the run;
                ' otherwise it serves just this call.
                If String.Equals(_cacheConnection, cs, StringComparison.Ordinal) AndAlso cache Is _resolved Then _suggested = map
            End SyncLock
        End If
        Dim value As String = Nothing
        If map.TryGetValue(treeId, value) Then Return value
        Return ""
    End Function

    ''' <summary>
    ''' Uses the default connection string, so any account whose class cannot be resolved is checked
    ''' as the empty class.
    ''' </summary>
    Public Shared Function IsProfitAndLossAccount(treeId As Long) As Boolean
        Return VelratoAccountClassifier.IsProfitAndLoss(ResolveClass(treeId))
    End Function

    ''' <summary>
    ''' Null, DBNull and values that cannot be converted all become 0, which the callers treat as
    ''' "no id".
    ''' </summary>
    Private Shared Function ToLong(value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Try
            Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function
End Class
