' Reads the security tables inside a caller's SQL transaction and turns captured rows into the
' in-memory forms the prior-policy logic compares and writes. ReadTable reads with HOLDLOCK, and
' between BeginReadOnlyTableCache and EndReadOnlyTableCache it keeps each table it reads for that
' transaction, so repeated reads return the same DataTable. Begin can preload SeededTable from a
' process-wide seed or the disk cache for a matching seed key. End publishes that table back as
' the seed, writing it to disk only when it changed. ReadSnapshotTableStamp condenses
' TblSecurityDataScope into one comparable string, and the remaining helpers index legacy
' compatibility text and build metadata buffer rows.
Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    ''' <summary>
    ''' Gathers a user's groups from two sources, a GroupNo column on the captured user rows and the
    ''' membership table, keeping only groups that appear in roles; the set collapses a group found
    ''' in both sources.
    ''' </summary>
    Private Shared Function CapturedMembership(capture As SilaPermissionPriorCapture, userNo As Long, _
        roles As IDictionary(Of Long, Guid)) As HashSet(Of Long)
        Dim groups As New HashSet(Of Long)()
        For Each row In capture.Users.AsEnumerable().Where(Function(x) CLng(x("UserNo")) = userNo)
            If row.Table.Columns.Contains("GroupNo") AndAlso Not IsDBNull(row("GroupNo")) Then
                Dim grp = Convert.ToInt64(row("GroupNo"), Globalization.CultureInfo.InvariantCulture)
                If roles.ContainsKey(grp) Then groups.Add(grp)
            End If
        Next
        ' When the membership table is absent or lacks these columns, only the user rows
        ' contribute.
        If HasColumns(capture.Memberships, "UserNo", "GroupNo") Then
            For Each row In capture.Memberships.AsEnumerable().Where(Function(x) CLng(x("UserNo")) = userNo)
                Dim grp = Convert.ToInt64(row("GroupNo"), Globalization.CultureInfo.InvariantCulture)
                If roles.ContainsKey(grp) Then groups.Add(grp)
            Next
        End If
        Return groups
    End Function
    ''' <summary>
    ''' Builds an index keyed "principalID:resourceKey" (case-insensitive) mapping each listed
    ''' action to its granted flag, from principal-type-1 rows only; for example, PrincipalID 7 with
    ''' LegacyCompat "View=1;Edit=0" gives index("7:" &amp; key) = {View: True, Edit: False}. If any
    ''' required column is missing, the index comes back empty.
    ''' </summary>
    Private Shared Function IndexExistingCompatibility(scopes As DataTable) As Dictionary(Of String, Dictionary(Of String, Boolean))
        Dim index As New Dictionary(Of String, Dictionary(Of String, Boolean))(StringComparer.OrdinalIgnoreCase)
        If Not HasColumns(scopes, "PrincipalType", "PrincipalID", "ResourceKey", "LegacyCompat") Then Return index
        For Each row As DataRow In scopes.Rows
            If Convert.ToInt32(row("PrincipalType"), Globalization.CultureInfo.InvariantCulture) <> 1 Then Continue For
            If IsDBNull(row("LegacyCompat")) Then Continue For
            Dim legacy = Convert.ToString(row("LegacyCompat"), Globalization.CultureInfo.InvariantCulture)
            If legacy = String.Empty Then Continue For
            Dim resourceKey = Convert.ToString(row("ResourceKey"), Globalization.CultureInfo.InvariantCulture)
            SilaPermissionPriorPolicy.RequireOrdinaryResource(resourceKey)
            ' A resource with no catalog definitions is skipped, so its text is never parsed.
            If SilaPermissionCatalog.ResourceDefinitions(resourceKey).Count = 0 Then Continue For
            Dim key = Convert.ToInt64(row("PrincipalID"), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture) _
                & ":" & resourceKey
            ' Two rows for the same principal and resource (ignoring case) make the whole index
            ' fail.
            If index.ContainsKey(key) Then Throw Invalid("DUPLICATE_RESOURCE")
            Dim validActions = New HashSet(Of String)(SilaPermissionCatalog.ResourceDefinitions(resourceKey) _
                .Select(Function(item) item.ActionName), StringComparer.OrdinalIgnoreCase)
            Dim actions As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
            For Each segment In legacy.Split(";"c)
                Dim parts = segment.Split("="c)
                ' Each segment must be exactly name=0 or name=1, with a catalog action named only
                ' once; a trailing ";" leaves an empty one-part segment and so also throws.
                If parts.Length <> 2 OrElse (parts(1) <> "0" AndAlso parts(1) <> "1") OrElse actions.ContainsKey(parts(0)) OrElse Not validActions.Contains(parts(0)) Then Throw Invalid("LEGACY_COMPAT_CORRUPT")
                actions.Add(parts(0), parts(1) = "1")
            Next
            index.Add(key, actions)
        Next
        Return index
    End Function
    ''' <summary>
    ''' Returns Nothing both when the group has no entry for the resource and when the action is not
    ''' listed, which keeps "not recorded" apart from an explicit False.
    ''' </summary>
    Private Shared Function ExistingCompatibility(index As IDictionary(Of String, Dictionary(Of String, Boolean)), _
        groupNo As Long, definition As VelratoPermissionDefinition) As Boolean?
        Dim actions As Dictionary(Of String, Boolean) = Nothing
        If Not index.TryGetValue(groupNo.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & definition.ResourceKey, actions) Then Return Nothing
        Dim granted As Boolean
        If actions.TryGetValue(definition.ActionName, granted) Then Return granted
        Return Nothing
    End Function
    ''' <summary>
    ''' MB and MN records must carry a "group" field, otherwise the dictionary lookup throws. Other
    ''' kinds fall back to "key" or an empty string, and the item part prefers "u" over "r". The row
    ''' is stored with ScopeMode 1, ProfileReady False, the record's revision and UpdatedBy 0.
    ''' </summary>
    Private Shared Sub InsertInitial(capture As SilaPermissionPriorCapture, principalType As Integer, principalID As Long, record As SilaPermissionPriorMetadata)
        Dim domainValue = If(record.Kind = "MB" OrElse record.Kind = "MN", record.Fields("group"), If(record.Fields.ContainsKey("key"), record.Fields("key"), String.Empty))
        Dim itemValue = If(record.Fields.ContainsKey("u"), record.Fields("u"), If(record.Fields.ContainsKey("r"), record.Fields("r"), String.Empty))
        Dim resourceKey = SilaPermissionPriorPolicy.StorageKey(record.Kind, domainValue, itemValue)
        Dim legacy = SilaPermissionPriorPolicy.Format(record, principalType, principalID)
        If capture.MetadataBuffer Is Nothing Then Throw Invalid("METADATA_BUFFER")
        ' Adding a second row with the same principal type, ID and resource key breaks the
        ' buffer's primary key, so Rows.Add throws.
        capture.MetadataBuffer.Rows.Add(CByte(principalType), principalID, resourceKey, CByte(1), False, record.Revision, legacy, 0L)
    End Sub
    ''' <summary>
    ''' Matches the columns of TblSecurityDataScope that the stamp query reads. The three-column
    ''' primary key rejects duplicate entries, and the MaxLength limits reject overlong keys or
    ''' legacy text when a row is added.
    ''' </summary>
    Private Shared Function NewMetadataBuffer() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("PrincipalType", GetType(Byte))
        table.Columns.Add("PrincipalID", GetType(Long))
        table.Columns.Add("ResourceKey", GetType(String)).MaxLength = 180
        table.Columns.Add("ScopeMode", GetType(Byte))
        table.Columns.Add("ProfileReady", GetType(Boolean))
        table.Columns.Add("ProfileVersion", GetType(Integer))
        table.Columns.Add("LegacyCompat", GetType(String)).MaxLength = 1024
        table.Columns.Add("UpdatedBy", GetType(Long))
        table.PrimaryKey = New DataColumn() {table.Columns("PrincipalType"), table.Columns("PrincipalID"), table.Columns("ResourceKey")}
        Return table
    End Function
    ''' <summary>
    ''' Takes alternating key and value arguments, so Fields("u", "5", "r", "2") gives {u: "5", r:
    ''' "2"}; an odd count or a repeated key (case-sensitive) throws.
    ''' </summary>
    Private Shared Function Fields(ParamArray entries As String()) As Dictionary(Of String, String)
        If entries.Length Mod 2 <> 0 Then Throw Invalid("FIELDS")
        Dim result As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For index = 0 To entries.Length - 1 Step 2
            If result.ContainsKey(entries(index)) Then Throw Invalid("FIELDS")
            result.Add(entries(index), entries(index + 1))
        Next
        Return result
    End Function
    Private Shared Function Bit(value As Boolean) As String
        Return If(value, "1", "0")
    End Function
    ''' <summary>
    ''' Ignores zero and negative numbers in the rows and compares as sets. Rows 0, 3, 3, 5 against
    ''' actual {5, 3} return True.
    ''' </summary>
    Private Shared Function SamePrincipalNumbers(rows As DataTable, numberColumn As String, actual As IEnumerable(Of Long)) As Boolean
        Dim expected = New HashSet(Of Long)(rows.AsEnumerable().Select(Function(row) CLng(row(numberColumn))).Where(Function(number) number > 0))
        Return expected.SetEquals(actual)
    End Function
    ''' <summary>
    ''' Equal counts plus every left key being present in right with the same Guid is enough,
    ''' because dictionary keys are unique.
    ''' </summary>
    Private Shared Function SameInstances(left As IDictionary(Of Long, Guid), right As IDictionary(Of Long, Guid)) As Boolean
        Return left.Count = right.Count AndAlso left.All(Function(pair) right.ContainsKey(pair.Key) AndAlso right(pair.Key) = pair.Value)
    End Function
    ''' <summary>
    ''' Produces "count|checksum|binary checksum|total legacy bytes|version sum|CG legacy text", so
    ''' any change in these columns is likely to change the string. UpdatedBy is not part of it.
    ''' HOLDLOCK keeps the scanned rows locked until the transaction ends, so a stamp read again in
    ''' the same transaction matches.
    ''' </summary>
    Friend Shared Function ReadSnapshotTableStamp(connection As SqlConnection, transaction As SqlTransaction) As String
        Using scopeCommand As New SqlCommand( _
            "SELECT CONVERT(nvarchar(20),COUNT(*))" _
            & "+N'|'+CONVERT(nvarchar(20),ISNULL(CHECKSUM_AGG(CHECKSUM(PrincipalType,PrincipalID,ResourceKey,ScopeMode,ProfileReady,ProfileVersion,LegacyCompat)),0))" _
            & "+N'|'+CONVERT(nvarchar(20),ISNULL(CHECKSUM_AGG(BINARY_CHECKSUM(PrincipalType,PrincipalID,ResourceKey,ScopeMode,ProfileReady,ProfileVersion,LegacyCompat)),0))" _
            & "+N'|'+CONVERT(nvarchar(30),ISNULL(SUM(CONVERT(bigint,DATALENGTH(LegacyCompat))),0))" _
            & "+N'|'+CONVERT(nvarchar(30),ISNULL(SUM(CONVERT(bigint,ISNULL(ProfileVersion,0))),0))" _
            & "+N'|'+ISNULL(MAX(CASE WHEN PrincipalType=1 AND PrincipalID=0 AND ResourceKey=@cg THEN CONVERT(nvarchar(4000),LegacyCompat) END),N'')" _
            & " FROM dbo.[TblSecurityDataScope] WITH (HOLDLOCK)", connection, transaction)
            ' Puts the principal 1/0 row under the CG storage key into the stamp verbatim, not
            ' just as part of the checksums.
            scopeCommand.Parameters.Add("@cg", SqlDbType.NVarChar, 180).Value = SilaPermissionPriorPolicy.StorageKey("CG", "", "")
            scopeCommand.CommandTimeout = 120
            Return Convert.ToString(scopeCommand.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function
    ''' <summary>
    ''' Without a transaction nothing is cached and ReadTable always queries. If neither the
    ''' in-memory seed nor the disk cache matches seedKey, SeededTable is read from the database on
    ''' first use.
    ''' </summary>
    Friend Shared Sub BeginReadOnlyTableCache(transaction As SqlTransaction, Optional seedKey As String = Nothing)
        If transaction Is Nothing Then Return
        ' Drops any cache left from an earlier Begin on the same transaction, so this call starts
        ' clean.
        ReadOnlyTableCaches.Remove(transaction)
        Dim tables As New Dictionary(Of String, DataTable)(StringComparer.Ordinal)
        If Not String.IsNullOrEmpty(seedKey) Then
            SyncLock SeedSync
                If String.Equals(_seedKey, seedKey, StringComparison.Ordinal) AndAlso _seedTable IsNot Nothing Then tables(SeededTable) = _seedTable
            End SyncLock
            If Not tables.ContainsKey(SeededTable) Then
                Dim diskTable As DataTable = VelratoPermissionScopeDiskCache.TryLoad(seedKey)
                If diskTable IsNot Nothing Then
                    tables(SeededTable) = diskTable
                    SyncLock SeedSync
                        _seedKey = seedKey
                        _seedTable = diskTable
                    End SyncLock
                End If
            End If
        End If
        ReadOnlyTableCaches.Add(transaction, tables)
    End Sub
    ''' <summary>
    ''' The SeededTable held for this transaction becomes the process seed either way. It goes to
    ''' disk only when the key or the table instance differs from the previous seed, so a table that
    ''' itself came from the seed is not saved again.
    ''' </summary>
    Friend Shared Sub EndReadOnlyTableCache(transaction As SqlTransaction, Optional seedKey As String = Nothing)
        If transaction IsNot Nothing Then
            Dim tables As Dictionary(Of String, DataTable) = Nothing
            Dim scopes As DataTable = Nothing
            If Not String.IsNullOrEmpty(seedKey) AndAlso ReadOnlyTableCaches.TryGetValue(transaction, tables) _
                AndAlso tables.TryGetValue(SeededTable, scopes) Then
                Dim fresh As Boolean
                SyncLock SeedSync
                    fresh = Not String.Equals(_seedKey, seedKey, StringComparison.Ordinal) OrElse _
                        Not Object.ReferenceEquals(_seedTable, scopes)
                    _seedKey = seedKey
                    _seedTable = scopes
                End SyncLock
                If fresh Then VelratoPermissionScopeDiskCache.Save(seedKey, scopes)
            End If
            ReadOnlyTableCaches.Remove(transaction)
        End If
    End Sub
    Friend Shared Sub ResetSeededTablesForTests()
        SyncLock SeedSync
            _seedKey = Nothing
            _seedTable = Nothing
        End SyncLock
    End Sub
    ''' <summary>
    ''' Only names in this fixed list are accepted, because the name is concatenated into the SQL
    ''' text. A cache hit returns the same DataTable instance every time, so callers share it.
    ''' </summary>
    Friend Shared Function ReadTable(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As DataTable
        If Not {"TblSecurity", "TblUser", "TblSecurityPermission", "TblUserSecurityRole", "TblUserPermissionOverride", _
            SeededTable, "TblSecurityAudit", "TblSecurityMigrationState"}.Contains(tableName, StringComparer.Ordinal) Then Throw Invalid("TABLE")
        Dim cachedMap As Dictionary(Of String, DataTable) = Nothing
        Dim cachedTable As DataTable = Nothing
        If transaction IsNot Nothing AndAlso ReadOnlyTableCaches.TryGetValue(transaction, cachedMap) _
            AndAlso cachedMap.TryGetValue(tableName, cachedTable) Then Return cachedTable
        Dim table As New DataTable(tableName)
        ' For a table that does not exist, the IF skips the SELECT and Fill leaves a table with no
        ' columns, which callers detect with HasColumns.
        Using command As New SqlCommand("IF OBJECT_ID(@name,N'U') IS NOT NULL EXEC(N'SELECT * FROM dbo.[" & tableName & "] WITH (HOLDLOCK)');", connection, transaction)
            Using adapter As New SqlDataAdapter(command)
                command.Parameters.Add("@name", SqlDbType.NVarChar, 128).Value = "dbo." & tableName
                command.CommandTimeout = 120
                adapter.Fill(table)
            End Using
        End Using
        ' Only a real read of an existing table joins the transaction cache
        If cachedMap IsNot Nothing AndAlso table.Columns.Count > 0 Then cachedMap(tableName) = table
        Return table
    End Function
    ''' <summary>
    ''' A Nothing table always fails; with no names given, any non-null table passes.
    ''' </summary>
    Friend Shared Function HasColumns(table As DataTable, ParamArray names As String()) As Boolean
        Return table IsNot Nothing AndAlso names.All(Function(name) table.Columns.Contains(name))
    End Function
    ''' <summary>
    ''' Runs the core check with no failure callback and scope group 0.
    ''' </summary>
    Friend Shared Function VerifyReadOnly(connection As SqlConnection, transaction As SqlTransaction) As String
        Return VerifyReadOnlyCore(connection, transaction, Nothing, 0)
    End Function
    Friend Shared Function VerifyReadOnly(connection As SqlConnection, transaction As SqlTransaction, scopeGroupNo As Long) As String
        Return VerifyReadOnlyCore(connection, transaction, Nothing, scopeGroupNo)
    End Function
    ''' <summary>
    ''' Records the message of the exception passed to the callback. When the result is
    ''' PERMISSION_PRIOR_METADATA_MISSING and that message is one of the listed record kinds, the
    ''' kind is appended, for example "PERMISSION_PRIOR_METADATA_MISSING_RH". Any other message is
    ''' dropped from the result.
    ''' </summary>
    Friend Shared Function ReadSafeDiagnostic(connection As SqlConnection, transaction As SqlTransaction) As String
        Dim resource = String.Empty
        Dim result = VerifyReadOnlyCore(connection, transaction, Sub(exception) resource = exception.Message, 0)
        If result = "PERMISSION_PRIOR_METADATA_MISSING" AndAlso {"CO", "CG", "RH", "UH", "LC", "LH", "RA", "RF", "AC", "RK", "FK", "MB", "MN", "UC", "UK"}.Contains(resource) Then
            Return result & "_" & resource
        Else
            Return result
        End If
    End Function
End Class
