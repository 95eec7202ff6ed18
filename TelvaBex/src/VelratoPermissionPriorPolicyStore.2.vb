' Builds the strings and records that tie permission prior-policy data to one database, one user
' and one membership state, and writes revisioned policy records.
' CurrentNativeGenerationInTransaction sends several queries in one batch and reads the result
' sets back in the same order. It hashes the mode notes and the membership rows, then prefixes the
' database identity hash returned by ReadSourceBinding. ReadSourceBinding caches that hash in two
' places: per transaction in ReadOnlyTableCaches, and process-wide in SourceBindingMemo under
' SourceBindingSync for 30 seconds. WriteCurrentRecord applies revision-checked inserts or
' updates, and BindRuntimeSnapshot fills a snapshot's binding and prior-policy evidence from
' seeded records and override rows.
Option Strict On
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    ''' <summary>
    ''' Returns colon-joined parts: source binding, the company record's "c" field, the generation
    ''' revision, userNo, the user instance ("administrator" when userNo is 0) and the mode hash,
    ''' plus a membership hash when userNo &gt; 0. The HOLDLOCK reads keep those rows stable until
    ''' the caller's transaction ends.
    ''' </summary>
    Private Shared Function CurrentNativeGenerationInTransaction(connection As SqlConnection,
                                                                 transaction As SqlTransaction,
                                                                 userNo As Long) As String
        RequireTransaction(connection, transaction)
        ' Zero is allowed and means no user: the user and membership result sets are then never
        ' requested, so the reader reads fewer result sets.
        If userNo < 0L Then Throw Invalid("SOURCE_BINDING_UNAVAILABLE")
        Dim sql As New System.Text.StringBuilder()
        sql.Append("SELECT ResourceKey,LegacyCompat,ProfileVersion FROM dbo.TblSecurityDataScope WITH(HOLDLOCK) WHERE PrincipalType=1 AND PrincipalID=0 AND ResourceKey IN(@company,@generation) AND ProfileReady=0 AND ScopeMode=1;")
        ' The result sets come back in the order they are appended here, and the reader below
        ' consumes them in exactly that order.
        If userNo > 0L Then sql.Append("SELECT PermissionInstanceID FROM dbo.TblUser WITH(HOLDLOCK) WHERE UserNo=@user;")
        sql.Append("SELECT ISNULL(Notes,N'') FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version;")
        If userNo > 0L Then
            ' The first SELECT yields 1 when TblGroupAndSheet does not exist, and that branch then
            ' returns NULL sheets. UNION merges groups from TblUser and TblUserSecurityRole
            ' without duplicates, and groups <= 0 are dropped. LEFT JOINs keep groups that have no
            ' TblSecurity or sheet row, and ORDER BY fixes the row order so the hash below is
            ' reproducible.
            sql.Append("SELECT CASE WHEN OBJECT_ID(N'dbo.TblGroupAndSheet',N'U') IS NULL THEN 1 ELSE 0 END;" &
                       "IF OBJECT_ID(N'dbo.TblGroupAndSheet',N'U') IS NULL BEGIN ;" &
                       "WITH MemberGroups AS(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user UNION SELECT GroupNo FROM dbo.TblUserSecurityRole WHERE UserNo=@user) " &
                       "SELECT m.GroupNo,r.PermissionInstanceID,CAST(NULL AS bigint) SheetID FROM MemberGroups m LEFT JOIN dbo.TblSecurity r ON r.GroupNo=m.GroupNo WHERE m.GroupNo>0 ORDER BY m.GroupNo; END ELSE BEGIN ;" &
                       "WITH MemberGroups AS(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user UNION SELECT GroupNo FROM dbo.TblUserSecurityRole WHERE UserNo=@user) " &
                       "SELECT m.GroupNo,r.PermissionInstanceID,b.SheetID FROM MemberGroups m LEFT JOIN dbo.TblSecurity r ON r.GroupNo=m.GroupNo LEFT JOIN dbo.TblGroupAndSheet b ON b.GroupNo=m.GroupNo WHERE m.GroupNo>0 ORDER BY m.GroupNo,b.SheetID; END")
        End If
        Dim company As SilaPermissionPriorMetadata = Nothing, generation As SilaPermissionPriorMetadata = Nothing
        ' The "administrator" value only survives when userNo is 0, because the user branch
        ' overwrites it or throws.
        Dim userInstance As String = "administrator", modeState As Object = Nothing
        Dim bookGeneration As New System.Text.StringBuilder()
        Using command As New SqlCommand(sql.ToString(), connection, transaction)
            command.Parameters.Add("@company", SqlDbType.NVarChar, 180).Value = SilaPermissionPriorPolicy.StorageKey("CO", String.Empty, String.Empty)
            command.Parameters.Add("@generation", SqlDbType.NVarChar, 180).Value = SilaPermissionPriorPolicy.StorageKey("CG", String.Empty, String.Empty)
            command.Parameters.Add("@version", SqlDbType.Int).Value = 2
            If userNo > 0L Then command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Rows are parsed as principal type 1, ID 0, matching the WHERE clause, with
                    ' ProfileVersion as the revision.
                    Dim record = SilaPermissionPriorPolicy.Parse(reader.GetString(0), reader.GetString(1), 1, 0L, reader.GetInt32(2))
                    ' The IN clause admits only the two keys, so any row whose kind is not "CO" is
                    ' the generation record.
                    If record.Kind = "CO" Then company = record Else generation = record
                End While
                ' Both records must exist and carry the same "c" value; otherwise no generation
                ' string is produced.
                If company Is Nothing OrElse generation Is Nothing OrElse company.Fields("c") <> generation.Fields("c") Then Throw Invalid("GENERATION_BINDING")
                If userNo > 0L Then
                    reader.NextResult()
                    Dim userValue As Object = Nothing
                    If reader.Read() Then userValue = reader.GetValue(0)
                    ' A missing row, a NULL or Guid.Empty all count as an unknown user; DirectCast
                    ' requires the column to hold a Guid.
                    If userValue Is Nothing OrElse IsDBNull(userValue) OrElse DirectCast(userValue, Guid) = Guid.Empty Then Throw Invalid("USER_NOT_FOUND")
                    userInstance = DirectCast(userValue, Guid).ToString("N")
                End If
                ' The migration-state result set is requested on every call, so this NextResult
                ' runs regardless of userNo. ISNULL turns NULL notes into an empty string, so only
                ' a missing version-2 row throws.
                reader.NextResult()
                If reader.Read() Then modeState = reader.GetValue(0)
                If modeState Is Nothing OrElse IsDBNull(modeState) Then Throw Invalid("MODE_STATE_MISSING")
                If userNo > 0L Then
                    reader.NextResult()
                    ' The "books-absent|" prefix separates "table missing" from "table present but
                    ' no sheets", which would otherwise both hash as "no-book" rows.
                    If reader.Read() AndAlso Convert.ToInt32(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture) = 1 Then bookGeneration.Append("books-absent|")
                    reader.NextResult()
                    While reader.Read()
                        ' Each row becomes "group:role:sheet|". For example, group 7 with no
                        ' TblSecurity row and sheet 12 gives "7:missing-role:12|".
                        bookGeneration.Append(Convert.ToInt64(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)).Append(":"c)
                        bookGeneration.Append(If(reader.IsDBNull(1), "missing-role", reader.GetGuid(1).ToString("N"))).Append(":"c)
                        bookGeneration.Append(If(reader.IsDBNull(2), "no-book", Convert.ToInt64(reader.GetValue(2), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))).Append("|"c)
                    End While
                End If
            End Using
        End Using
        Dim modeSignature As String
        Using sha256 = Security.Cryptography.SHA256.Create()
            ' Produces 64 uppercase hex characters; this must match ReadModeSignature's
            ' computation so that mode signatures compare equal.
            modeSignature = BitConverter.ToString(sha256.ComputeHash(Text.Encoding.UTF8.GetBytes(Convert.ToString(modeState, Globalization.CultureInfo.InvariantCulture)))).Replace("-", String.Empty)
        End Using
        ' ReadSourceBinding runs only after the reader is disposed, because it issues its own
        ' command on the same connection.
        Dim generationValue = ReadSourceBinding(connection, transaction) & ":" & company.Fields("c") & ":" &
                              generation.Revision.ToString(Globalization.CultureInfo.InvariantCulture) & ":" &
                              userNo.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & userInstance
        generationValue &= ":" & modeSignature
        If userNo > 0L Then
            Using sha256 = Security.Cryptography.SHA256.Create()
                ' The final form for a user is
                ' binding:c:revision:userNo:instance:modeHash:bookHash; for userNo 0 the last part
                ' is absent.
                generationValue &= ":" & BitConverter.ToString(sha256.ComputeHash(Text.Encoding.UTF8.GetBytes(bookGeneration.ToString()))).Replace("-", String.Empty)
            End Using
        End If
        Return generationValue
    End Function

    ''' <summary>
    ''' Performs the same hash as the inline mode computation. ExecuteScalar returns Nothing when no
    ''' version-2 row exists, which throws MODE_STATE_MISSING.
    ''' </summary>
    Private Shared Function ReadModeSignature(connection As SqlConnection, transaction As SqlTransaction) As String
        Using command As New SqlCommand("SELECT ISNULL(Notes,N'') FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version", connection, transaction)
            command.Parameters.Add("@version", SqlDbType.Int).Value = 2
            Dim modeState = command.ExecuteScalar()
            If modeState Is Nothing OrElse IsDBNull(modeState) Then Throw Invalid("MODE_STATE_MISSING")
            Using sha256 = Security.Cryptography.SHA256.Create()
                Return BitConverter.ToString(sha256.ComputeHash(Text.Encoding.UTF8.GetBytes(Convert.ToString(modeState, Globalization.CultureInfo.InvariantCulture)))).Replace("-", String.Empty)
            End Using
        End Using
    End Function

    Private Shared Sub AppendBookGenerationRows(connection As SqlConnection,
                                                transaction As SqlTransaction,
                                                userNo As Long,
                                                sql As String,
                                                target As System.Text.StringBuilder)
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Using reader = command.ExecuteReader()
                While reader.Read()
                    target.Append(Convert.ToInt64(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)).Append(":"c)
                    target.Append(If(reader.IsDBNull(1), "missing-role", reader.GetGuid(1).ToString("N"))).Append(":"c)
                    target.Append(If(reader.IsDBNull(2), "no-book", Convert.ToInt64(reader.GetValue(2), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))).Append("|"c)
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Forces the next ReadSourceBinding for each connection to query the server; per-transaction
    ''' caches in ReadOnlyTableCaches are left as they are.
    ''' </summary>
    Friend Shared Sub ResetSourceBindingMemo()
        SyncLock SourceBindingSync
            SourceBindingMemo.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Lookup order is the per-transaction table cache, then a memo entry under 30 seconds old,
    ''' then a server query. The result is a 64-character uppercase hex hash.
    ''' </summary>
    Friend Shared Function ReadSourceBinding(connection As SqlConnection, transaction As SqlTransaction) As String
        Dim tableCache As Dictionary(Of String, DataTable) = Nothing
        Dim cached As DataTable = Nothing
        ' Only transactions already registered in ReadOnlyTableCaches get a cache; the cached
        ' table holds one row with the hash.
        If transaction IsNot Nothing AndAlso ReadOnlyTableCaches.TryGetValue(transaction, tableCache) AndAlso tableCache.TryGetValue(
            "#SourceBinding", cached) Then Return Convert.ToString(cached.Rows(0)(0), Globalization.CultureInfo.InvariantCulture)
        Dim key As String = Nothing
        If connection IsNot Nothing Then
            ' The memo key is "DataSource|Database", so different connections to the same database
            ' share one entry.
            key = connection.DataSource & "|" & connection.Database
            SyncLock SourceBindingSync
                Dim entry As New KeyValuePair(Of String, DateTime)()
                ' Entries 30 seconds or older fall through to a fresh query, which replaces them.
                If SourceBindingMemo.TryGetValue(key, entry) AndAlso
                   (DateTime.UtcNow - entry.Value).TotalSeconds < 30.0 Then
                    Return entry.Key
                End If
            End SyncLock
        End If

        ' Including database_id, create_date and database_guid means a database recreated under
        ' the same server and name yields a different hash.
        Using command As New SqlCommand("SELECT CONVERT(nvarchar(128),SERVERPROPERTY('ServerName')),DB_NAME(),d.database_id,d.create_date,r.database_guid " &
                                        "FROM sys.databases d JOIN sys.database_recovery_status r ON r.database_id=d.database_id " &
                                        "WHERE d.database_id=DB_ID();", connection, transaction)
            Using reader = command.ExecuteReader()
                ' No row, or a NULL in any of the five columns, throws rather than hashing partial
                ' identity.
                If Not reader.Read() OrElse Enumerable.Range(0, 5).Any(Function(index) reader.IsDBNull(index)) Then Throw Invalid("SOURCE_BINDING_UNAVAILABLE")
                ' NUL separators keep field boundaries unambiguous, so "ab"+"c" and "a"+"bc" hash
                ' differently; the date uses the culture-invariant round-trip "O" format.
                Dim material = Convert.ToString(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture) & ControlChars.NullChar &
                               Convert.ToString(reader.GetValue(1), Globalization.CultureInfo.InvariantCulture) & ControlChars.NullChar &
                               Convert.ToInt32(reader.GetValue(2), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture) & ControlChars.NullChar &
                               reader.GetDateTime(3).ToString("O", Globalization.CultureInfo.InvariantCulture) & ControlChars.NullChar &
                               reader.GetGuid(4).ToString("N")
                Using sha256 = Security.Cryptography.SHA256.Create()
                    Dim value = BitConverter.ToString(sha256.ComputeHash(Text.Encoding.UTF8.GetBytes(material))).Replace("-", String.Empty)
                    If key IsNot Nothing Then
                        SyncLock SourceBindingSync
                            ' The memo is refreshed with a new timestamp each time the server is
                            ' queried.
                            SourceBindingMemo(key) = New KeyValuePair(Of String, DateTime)(value, DateTime.UtcNow)
                        End SyncLock
                    End If
                    If tableCache IsNot Nothing Then
                        Dim valueTable As New DataTable("#SourceBinding")
                        ' Later calls in the same transaction then return this value without
                        ' touching the memo or the server.
                        valueTable.Columns.Add("v", GetType(String)) : valueTable.Rows.Add(value) : tableCache("#SourceBinding") = valueTable
                    End If
                    Return value
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' This is an optimistic write: record.Revision must be exactly expectedRevision + 1, and an
    ''' expectedRevision of 0 means create. Kinds not in the list, such as "CO", are rejected as
    ''' immutable.
    ''' </summary>
    Private Shared Sub WriteCurrentRecord(connection As SqlConnection,
                                          transaction As SqlTransaction,
                                          principalType As Integer,
                                          principalID As Long,
                                          record As SilaPermissionPriorMetadata,
                                          expectedRevision As Integer)
        RequireTransaction(connection, transaction)
        If record Is Nothing OrElse Not {"CG", "LH", "RA", "RK", "UH", "MN", "UK", "AC", "FK"}.Contains(record.Kind) Then
            Throw Invalid("IMMUTABLE_RECORD")
        End If
        If expectedRevision < 0 OrElse record.Revision <> expectedRevision + 1 Then Throw Invalid("REVISION")
        ' "MN" records key on their "group" field; other kinds use "key" when present, else an
        ' empty string.
        Dim subjectOrGroup = If(record.Kind = "MN", record.Fields("group"),
                                If(record.Fields.ContainsKey("key"), record.Fields("key"), String.Empty))
        ' "CG" has no user part; other kinds prefer "u" and fall back to "r".
        Dim user = If(record.Kind = "CG", String.Empty,
                      If(record.Fields.ContainsKey("u"), record.Fields("u"), record.Fields("r")))
        Dim key = SilaPermissionPriorPolicy.StorageKey(record.Kind, subjectOrGroup, user)
        Dim payload = SilaPermissionPriorPolicy.Format(record, principalType, principalID)
        ' On insert, UPDLOCK and HOLDLOCK lock the key range, so a concurrent insert cannot land
        ' between the existence check and the INSERT; an existing row raises error 50001. On
        ' update, the row matches only if its ProfileVersion equals @expected. For example,
        ' expected 3 against a stored 3 writes 4, while a stored 4 matches nothing and returns no
        ' row.
        Dim sql As String = If(expectedRevision = 0,
                               "DECLARE @changed TABLE(Revision int NOT NULL); IF EXISTS(SELECT 1 FROM dbo.TblSecurityDataScope WITH(UPDLOCK,HOLDLOCK) WHERE PrincipalType=@type AND PrincipalID=@id AND ResourceKey=@key) THROW 50001,'PERMISSION_PRIOR_STALE_RECORD',1; " &
                               "INSERT dbo.TblSecurityDataScope(PrincipalType,PrincipalID,ResourceKey,ScopeMode,ProfileReady,ProfileVersion,LegacyCompat,UpdatedBy) " &
                               "OUTPUT inserted.ProfileVersion INTO @changed(Revision) VALUES(@type,@id,@key,1,0,@revision,@payload,@actor); SELECT Revision FROM @changed;",
                               "DECLARE @changed TABLE(Revision int NOT NULL); UPDATE dbo.TblSecurityDataScope SET ProfileVersion=@revision,LegacyCompat=@payload,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@actor " &
                               "OUTPUT inserted.ProfileVersion INTO @changed(Revision) WHERE PrincipalType=@type AND PrincipalID=@id AND ResourceKey=@key AND ProfileVersion=@expected AND ProfileReady=0 AND ScopeMode=1; SELECT Revision FROM @changed;")
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@type", SqlDbType.Int).Value = principalType
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = principalID
            command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value = key
            command.Parameters.Add("@revision", SqlDbType.Int).Value = record.Revision
            command.Parameters.Add("@expected", SqlDbType.Int).Value = expectedRevision
            command.Parameters.Add("@payload", SqlDbType.NVarChar, 1024).Value = payload
            ' All writes record actor 0.
            command.Parameters.Add("@actor", SqlDbType.BigInt).Value = 0L
            Dim result = command.ExecuteScalar()
            ' An empty @changed table gives Nothing from ExecuteScalar, so any lost race or stale
            ' revision ends here as STALE_RECORD.
            If result Is Nothing OrElse IsDBNull(result) OrElse Convert.ToInt32(result, Globalization.CultureInfo.InvariantCulture) <> record.Revision Then
                Throw Invalid("STALE_RECORD")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Order matters: the transaction check, then the readiness check (a non-empty message becomes
    ''' an InvalidOperationException), then the source binding, and only for a real user the stamp,
    ''' membership and evidence.
    ''' </summary>
    Friend Shared Sub BindRuntimeSnapshot(snapshot As SilaPermissionSnapshot,
                                          connection As SqlConnection,
                                          transaction As SqlTransaction)
        RequireTransaction(connection, transaction)
        Dim readinessFailure = VerifyReadOnly(connection, transaction)
        If readinessFailure <> String.Empty Then Throw New InvalidOperationException(readinessFailure)
        snapshot.NativeSourceBinding = ReadSourceBinding(connection, transaction)
        ' User 0 gets only the source binding; PriorPolicyEvidence is left unassigned.
        If snapshot.UserNo = 0L Then Return

        Dim stamp = ReadUserEditStamp(connection, transaction, snapshot.UserNo)
        snapshot.NativeUserInstance = stamp.UserInstance
        ' The snapshot's group numbers must equal the stamp's role keys as sets; duplicate roles
        ' in the snapshot collapse.
        If Not New HashSet(Of Long)(snapshot.Roles.Select(Function(role) role.GroupNo)).SetEquals(stamp.RoleInstances.Keys) Then
            Throw Invalid("MEMBERSHIP_SNAPSHOT")
        End If
        Dim seeded = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        Dim company = RequireRecord(seeded, 1, 0L, SilaPermissionPriorPolicy.StorageKey("CO", String.Empty, String.Empty))
        Dim facts As New VelratoPriorPolicyEvidence() With {.PolicyVersion = 1, .BoundSubjectUserNo = snapshot.UserNo,
                                                         .OldSchemaReadyAndMigrated = company.Fields("old") = "1"}
        For Each role In snapshot.Roles
            ' This lookup cannot miss, because the set comparison above already matched every
            ' group.
            Dim roleInstance = stamp.RoleInstances(role.GroupNo)
            Dim roleKey = roleInstance.ToString("N")
            ' Role records are stored under principal type 1 with the group number as principal
            ' ID, keyed by the role instance.
            Dim roleFacts = RequireRecord(seeded, 1, role.GroupNo, SilaPermissionPriorPolicy.StorageKey("RH", String.Empty, roleKey))
            facts.RoleFacts.Add(New SilaPriorPolicyRoleFacts() With {.GroupNo = role.GroupNo,
                                                                     .PriorHasAnyGrantOrScopeRow = roleFacts.Fields("pc") = "1",
                                                                     .HistoricalScreenAudit = roleFacts.Fields("ps") = "1"})
            BindRoleCapacities(role, roleKey, seeded)
        Next
        ' Only this user's override rows are considered. Rows are skipped when the key is not in
        ' the catalog, does not match its catalog spelling case-insensitively, has an effect other
        ' than 1, or lacks UpdatedAt or UpdatedBy.
        For Each row In ReadTable(connection, transaction, "TblUserPermissionOverride").AsEnumerable().
                Where(Function(candidate) Convert.ToInt64(candidate("UserNo"), Globalization.CultureInfo.InvariantCulture) = snapshot.UserNo)
            Dim key = Convert.ToString(row("PermissionKey"), Globalization.CultureInfo.InvariantCulture).ToLowerInvariant()
            Dim definition = SilaPermissionCatalog.Find(key)
            If definition Is Nothing OrElse Not String.Equals(key, definition.PermissionKey, StringComparison.OrdinalIgnoreCase) OrElse
               Convert.ToInt32(row("Effect"), Globalization.CultureInfo.InvariantCulture) <> 1 OrElse
               IsDBNull(row("UpdatedAt")) OrElse IsDBNull(row("UpdatedBy")) Then Continue For
            Dim record As SilaPermissionPriorMetadata = Nothing
            ' The "UK" record under principal type 2 and this user is tried first, with "UC" as
            ' the fallback.
            seeded.TryGetValue(IndexPrefix(2, snapshot.UserNo) &
                               SilaPermissionPriorPolicy.StorageKey("UK", key, stamp.UserInstance.ToString("N")), record)
            If record Is Nothing Then seeded.TryGetValue(IndexPrefix(2, snapshot.UserNo) &
                               SilaPermissionPriorPolicy.StorageKey("UC", key, stamp.UserInstance.ToString("N")), record)
            ' A key counts as an eligible exact allow only when its record says eligible=1 and the
            ' witness recomputed from the stamp instances, key, Allow, UpdatedAt and UpdatedBy
            ' equals the stored witness.
            If record IsNot Nothing AndAlso record.Fields("eligible") = "1" AndAlso
               SilaPermissionPriorPolicy.EffectWitness(
                    stamp.CompanyInstance, stamp.UserInstance, key, SilaPermissionEffect.Allow,
                    DirectCast(row("UpdatedAt"), DateTime), Convert.ToInt64(row("UpdatedBy"), Globalization.CultureInfo.InvariantCulture)) = record.Fields("witness") Then
                facts.EligibleExactAllowKeys.Add(definition.PermissionKey)
            End If
        Next
        ' Evidence is assigned only after every check has passed, so a throw leaves the snapshot's
        ' earlier value in place.
        snapshot.PriorPolicyEvidence = facts
    End Sub

End Class
