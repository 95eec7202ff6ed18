' Coordinates invoice inventory posting on SQL Server through transaction-owned application locks,
' choosing per database between a keyed mode and the caller's legacy locking. KeyedAvailable
' probes the database and caches the answer per server and database. TryEnter, or EnterSqlPrefix
' followed by MarkKeyed, takes an intent lock on one shared gate resource plus exclusive locks on
' per-document, per-item and per-account names, and records them in a scope attached to the
' transaction. Once a transaction has a scope, the hint helpers rewrite table hints in SQL text.
' The remaining members classify SQL errors for retry and try to switch on row-versioning options
' in the database.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks

Public NotInheritable Class SilaPostingLocks
    ''' <summary>
    ''' Writers take this gate in IntentExclusive mode and TryEnterRead takes it in IntentShared
    ''' mode. TryEnter and TryEnterRead write the name inline, so all three spellings must stay
    ''' identical.
    ''' </summary>
    Friend Const GateResource As String = "Sila.Invoice.InventoryPosting"
    ''' <summary>
    ''' Wait passed to sp_getapplock. The 90 second command timeouts are longer, so a lock wait ends
    ''' in the THROW with BusyMessage rather than a client timeout.
    ''' </summary>
    Friend Const KeyTimeoutMilliseconds As Integer = 60000
    ''' <summary>
    ''' Spliced into SQL as an N'...' literal, so it must not contain a single quote.
    ''' </summary>
    Friend Const BusyMessage As String = "تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها."
    ''' <summary>
    ''' A transaction counts as keyed exactly when it has an entry here. The weak table drops the
    ''' entry together with the transaction object, so nothing has to remove it.
    ''' </summary>
    Private Shared ReadOnly Scopes As New ConditionalWeakTable(Of SqlTransaction, KeyedScope)
    ''' <summary>
    ''' When set, KeyedAvailable and EnterSqlPrefix report legacy without probing. Transactions that
    ''' already have a scope stay keyed.
    ''' </summary>
    Friend Shared ForceLegacy As Boolean

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Lock names already requested in this transaction, so repeated calls do not request them
    ''' again. Ordinal comparison matches the exact generated names.
    ''' </summary>
    Private NotInheritable Class KeyedScope
        Public ReadOnly Held As New HashSet(Of String)(StringComparer.Ordinal)
    End Class

    ''' <summary>
    ''' Probe answers keyed by "DataSource|Database", compared case-insensitively. It is always read
    ''' and written under ProbeGate.
    ''' </summary>
    Private Shared ReadOnly ProbeCache As New Dictionary(Of String, ProbeResult)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly ProbeGate As New Object()

    Private Structure ProbeResult
        Public Available As Boolean
        Public CheckedUtc As DateTime
    End Structure

    ''' <summary>
    ''' Yields 1 only if snapshot isolation state is 1, both named indexes exist, no procedure named
    ''' like SilaClassified% exists, and the database-level property Sila.PostingLock is not
    ''' 'legacy'. A missing property counts as empty, so it passes.
    ''' </summary>
    Friend Const AvailabilitySql As String =
        "SELECT CASE WHEN d.snapshot_isolation_state=1 AND INDEXPROPERTY(OBJECT_ID(N'dbo.TblQaid'),N'IX_TblQaid_QaidID',N'IndexID') IS NOT NULL AND INDEXPROPERTY(OBJECT_ID(N'dbo.TblTreeMelsavel'),N'IX_TblTreeMelsavel_TreeID',N'IndexID') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM sys.objects WHERE name LIKE N'SilaClassified%' AND type IN('P','PC')) AND ISNULL((SELECT TOP(1) CONVERT(nvarchar(40),value) FROM sys.extended_properties WHERE class=0 AND name=N'Sila.PostingLock'),N'')<>N'legacy' THEN 1 ELSE 0 END FROM sys.databases d WHERE d.database_id=DB_ID()"

    ''' <summary>
    ''' Fresh cached answers are returned without a query. Positive answers are trusted for 5
    ''' minutes and negative ones for 60 seconds, so a database that becomes eligible is noticed
    ''' within a minute. The probe itself runs outside the lock on the caller's connection and
    ''' transaction, so two threads may both probe, and the later write wins.
    ''' </summary>
    Friend Shared Function KeyedAvailable(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        If ForceLegacy OrElse connection Is Nothing Then Return False
        Dim key As String = Convert.ToString(connection.DataSource, System.Globalization.CultureInfo.InvariantCulture) & "|" & Convert.ToString(connection.Database, System.Globalization.CultureInfo.InvariantCulture)
        Dim cached As ProbeResult
        SyncLock ProbeGate
            If ProbeCache.TryGetValue(key, cached) Then
                Dim ttl = If(cached.Available, TimeSpan.FromMinutes(5), TimeSpan.FromSeconds(60))
                If (DateTime.UtcNow - cached.CheckedUtc) < ttl Then Return cached.Available
            End If
        End SyncLock

        Dim result As Boolean
        Using command As New SqlCommand(AvailabilitySql, connection, transaction)
            Dim scalar = command.ExecuteScalar()
            ' A null or DBNull result counts as unavailable, the same as 0.
            result = scalar IsNot Nothing AndAlso scalar IsNot DBNull.Value AndAlso Convert.ToInt32(scalar, System.Globalization.CultureInfo.InvariantCulture) = 1
        End Using
        SyncLock ProbeGate
            ProbeCache(key) = New ProbeResult With {.Available = result, .CheckedUtc = DateTime.UtcNow}
        End SyncLock
        Return result
    End Function

    ''' <summary>
    ''' Drops every cached answer so the next check probes again. The enable routines call it after
    ''' changing database options.
    ''' </summary>
    Friend Shared Sub ForgetAvailability()
        SyncLock ProbeGate
            ProbeCache.Clear()
        End SyncLock
    End Sub

    Friend Shared Function IsKeyed(transaction As SqlTransaction) As Boolean
        If transaction Is Nothing Then Return False
        Dim unused As KeyedScope = Nothing
        Return Scopes.TryGetValue(transaction, unused)
    End Function

    ''' <summary>
    ''' Under snapshot isolation reads already use row versions, so the READCOMMITTED hints are
    ''' added only for keyed transactions running at other isolation levels.
    ''' </summary>
    Friend Shared Function UseVersionHints(transaction As SqlTransaction) As Boolean
        Return IsKeyed(transaction) AndAlso transaction.IsolationLevel <> IsolationLevel.Snapshot
    End Function

    Friend Shared Function Versioned(transaction As SqlTransaction) As String
        Return If(UseVersionHints(transaction), " WITH(READCOMMITTED)", "")
    End Function

    ''' <summary>
    ''' Keyed transactions hold shared row locks until commit. Legacy transactions get the caller's
    ''' own hint back unchanged.
    ''' </summary>
    Friend Shared Function OwnedRows(transaction As SqlTransaction, legacyHint As String) As String
        Return If(IsKeyed(transaction), " WITH(REPEATABLEREAD)", legacyHint)
    End Function

    ''' <summary>
    ''' HOLDLOCK gives serializable range locking on rows that are referenced but not changed.
    ''' </summary>
    Friend Shared Function SharedReference(transaction As SqlTransaction, legacyHint As String) As String
        Return If(IsKeyed(transaction), " WITH(HOLDLOCK)", legacyHint)
    End Function

    ''' <summary>
    ''' Plain text replacement: the SQL must match spacing, table name and hint order exactly. For
    ''' example, "dbo.TblStore WITH(UPDLOCK,HOLDLOCK)" becomes "dbo.TblStore WITH(HOLDLOCK)", while
    ''' the TblStoreItem and TblSlahiaDate hints move from HOLDLOCK to REPEATABLEREAD. Legacy
    ''' transactions get the text unchanged.
    ''' </summary>
    Friend Shared Function StockRefreshSql(transaction As SqlTransaction, sql As String) As String
        If Not IsKeyed(transaction) Then Return sql
        sql = sql.Replace("dbo.TblStore WITH(UPDLOCK,HOLDLOCK)", "dbo.TblStore WITH(HOLDLOCK)") _
                 .Replace("dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK)", "dbo.TblStoreItem WITH(UPDLOCK,REPEATABLEREAD)") _
                 .Replace("dbo.TblSlahiaDate WITH(UPDLOCK,HOLDLOCK)", "dbo.TblSlahiaDate WITH(UPDLOCK,REPEATABLEREAD)")
        ' The join rewrites need aliases f and s with single spaces, and they are skipped under
        ' snapshot isolation.
        If Not UseVersionHints(transaction) Then Return sql
        Return sql.Replace(" JOIN dbo.TblFatora f ON ", " JOIN dbo.TblFatora f WITH(READCOMMITTED) ON ") _
                  .Replace(" JOIN dbo.TblSheet s ON ", " JOIN dbo.TblSheet s WITH(READCOMMITTED) ON ")
    End Function

    ''' <summary>
    ''' Matches "dbo.TblX alias" with exactly one space, where the alias is not a clause keyword and
    ''' is followed by ")" or a space plus a clause keyword. "FROM dbo.TblItem i WHERE" matches, but
    ''' an unaliased table, an existing "WITH(...)" or an alias followed by a comma or the end of
    ''' the text does not.
    ''' </summary>
    Private Shared ReadOnly AliasedTable As New System.Text.RegularExpressions.Regex("\bdbo\.(Tbl[A-Za-z0-9_]+) (?!(WITH|ON|WHERE|LEFT|JOIN|INNER|CROSS|GROUP|ORDER|UNION)\b)([A-Za-z_][A-Za-z0-9_]*)(?=(\)| (ON|WHERE|LEFT|JOIN|INNER|CROSS|GROUP|ORDER|UNION)\b))", System.Text.RegularExpressions.RegexOptions.CultureInvariant)

    Friend Shared Function ReadOnlySql(transaction As SqlTransaction, sql As String) As String
        If Not UseVersionHints(transaction) Then Return sql
        ' Group 3 is the alias, so "dbo.TblItem i WHERE" becomes "dbo.TblItem i
        ' WITH(READCOMMITTED) WHERE".
        Return AliasedTable.Replace(sql, "dbo.$1 $3 WITH(READCOMMITTED)")
    End Function

    ''' <summary>
    ''' Invariant formatting keeps the names free of separators: sheet 12 and invoice 345 give
    ''' "Sila.Posting.D:12:345". TryEnter, EnterSqlPrefix and MarkKeyed all use this format so Held
    ''' lookups match.
    ''' </summary>
    Friend Shared Function DocumentKey(sheet As Long, invoice As Long) As String
        Return "Sila.Posting.D:" & sheet.ToString(System.Globalization.CultureInfo.InvariantCulture) & ":" & invoice.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns False only when the transaction is not yet keyed and the database is not eligible.
    ''' Otherwise it returns True or throws, either on a bad connection or transaction pair or when
    ''' a lock cannot be taken within the timeout.
    ''' </summary>
    Friend Shared Function TryEnter(connection As SqlConnection, transaction As SqlTransaction, documents As IEnumerable(Of KeyValuePair(Of Long, Long)), items As IEnumerable(Of Long), accounts As IEnumerable(Of Long), Optional availabilityChecked As Boolean = False) As Boolean
        If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection Then
            Throw New InvalidOperationException("يلزم اتصال ومعاملة واحدة للعملية.")
        End If
        Dim scope As KeyedScope = Nothing
        If Not Scopes.TryGetValue(transaction, scope) Then
            ' A caller that has already probed can pass availabilityChecked to skip a second
            ' probe.
            If Not availabilityChecked AndAlso Not KeyedAvailable(connection, transaction) Then Return False
            Using gate As New SqlCommand(
                "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Sila.Invoice.InventoryPosting',@LockMode=N'IntentExclusive',@LockOwner=N'Transaction',@LockTimeout=" & KeyTimeoutMilliseconds.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                "; IF @r<0 THROW 51000,N'" & BusyMessage & "',1;",
                connection, transaction)
                gate.CommandTimeout = 90
                gate.ExecuteNonQuery()
            End Using
            ' The scope is registered only after the gate lock succeeds, so a failed gate leaves
            ' the transaction unkeyed.
            scope = New KeyedScope()
            Scopes.Add(transaction, scope)
        End If

        ' Names are ordered as documents, then items, then accounts, each ascending, so every
        ' transaction requests them in the same order. Ids of zero or below are dropped.
        Dim resources As New List(Of String)()
        If documents IsNot Nothing Then
            For Each key In (From d In documents Where d.Key > 0L AndAlso d.Value > 0L Order By d.Key, d.Value)
                resources.Add(DocumentKey(key.Key, key.Value))
            Next
        End If
        If items IsNot Nothing Then
            For Each item In (From i In items Where i > 0L Distinct Order By i)
                resources.Add("Sila.Posting.I:" & item.ToString(System.Globalization.CultureInfo.InvariantCulture))
            Next
        End If
        If accounts IsNot Nothing Then
            For Each account In (From a In accounts Where a > 0L Distinct Order By a)
                resources.Add("Sila.Posting.A:" & account.ToString(System.Globalization.CultureInfo.InvariantCulture))
            Next
        End If

        ' Names already held are skipped. If Held contains "Sila.Posting.I:7" and items are {7,
        ' 9}, only I:9 is requested.
        Dim filtered = resources.Where(Function(n) Not scope.Held.Contains(n)).ToList()
        ' Sends at most 150 lock calls per command, so 320 names go in three batches: 0–149,
        ' 150–299 and 300–319. Each batch is recorded in Held only after its command succeeds, and
        ' the THROW stops the batch at the first lock that times out.
        For start As Integer = 0 To filtered.Count - 1 Step 150
            Dim builder As New System.Text.StringBuilder("DECLARE @r int; ")
            For j As Integer = start To Math.Min(start + 149, filtered.Count - 1)
                builder.Append("EXEC @r=sys.sp_getapplock @Resource=N'").Append(filtered(j)).Append("',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=").Append(KeyTimeoutMilliseconds.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append("; IF @r<0 THROW 51000,N'").Append(BusyMessage).Append("',1; ")
            Next
            Using command As New SqlCommand(builder.ToString(), connection, transaction)
                command.CommandTimeout = 90
                command.ExecuteNonQuery()
            End Using
            For j As Integer = start To Math.Min(start + 149, filtered.Count - 1)
                scope.Held.Add(filtered(j))
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns SQL text to place before the caller's own batch instead of running it, and it never
    ''' probes the database. An unkeyed transaction gets the gate and document locks only when a
    ''' fresh positive answer is cached. Otherwise it gets "", meaning legacy mode. The transaction
    ''' may be Nothing here.
    ''' </summary>
    Friend Shared Function EnterSqlPrefix(connection As SqlConnection, transaction As SqlTransaction, documentKeys As IEnumerable(Of KeyValuePair(Of Long, Long))) As String
        If connection Is Nothing OrElse (transaction IsNot Nothing AndAlso transaction.Connection IsNot connection) Then
            Throw New InvalidOperationException("يلزم اتصال ومعاملة واحدة للعملية.")
        End If
        Dim existingScope As KeyedScope = Nothing
        Dim keyed = transaction IsNot Nothing AndAlso Scopes.TryGetValue(transaction, existingScope)
        If Not keyed Then
            If ForceLegacy Then Return ""
            Dim cacheKey As String = Convert.ToString(connection.DataSource, System.Globalization.CultureInfo.InvariantCulture) & "|" & Convert.ToString(connection.Database, System.Globalization.CultureInfo.InvariantCulture)
            SyncLock ProbeGate
                Dim cached As ProbeResult
                If Not ProbeCache.TryGetValue(cacheKey, cached) Then Return ""
                Dim ttl = If(cached.Available, TimeSpan.FromMinutes(5), TimeSpan.FromSeconds(60))
                ' A stale entry or a cached negative answer both mean legacy mode.
                If (DateTime.UtcNow - cached.CheckedUtc) >= ttl OrElse Not cached.Available Then Return ""
            End SyncLock
        End If

        Dim sql As New System.Text.StringBuilder()
        If Not keyed Then
            sql.Append("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'").Append(GateResource).Append("',@LockMode=N'IntentExclusive',@LockOwner=N'Transaction',@LockTimeout=").Append(KeyTimeoutMilliseconds.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append("; IF @r<0 THROW 51000,N'").Append(BusyMessage).Append("',1; ")
        End If
        Dim resources As New List(Of String)()
        If documentKeys IsNot Nothing Then
            For Each key In (From d In documentKeys Where d.Key > 0L AndAlso d.Value > 0L Order By d.Key, d.Value)
                resources.Add(DocumentKey(key.Key, key.Value))
            Next
        End If
        ' A keyed transaction already holds the gate, so only document names not yet held are
        ' added. If all are held, the result is "".
        If keyed Then resources = resources.Where(Function(n) Not existingScope.Held.Contains(n)).ToList()
        ' The variable is declared only when lock calls follow; in the unkeyed case the gate text
        ' has already declared it.
        If keyed AndAlso resources.Count > 0 Then sql.Append("DECLARE @r int; ")
        For Each resource In resources
            sql.Append("EXEC @r=sys.sp_getapplock @Resource=N'").Append(resource).Append("',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=").Append(KeyTimeoutMilliseconds.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append("; IF @r<0 THROW 51000,N'").Append(BusyMessage).Append("',1; ")
        Next
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Records the same document names that EnterSqlPrefix locked. Until it is called, the
    ''' transaction does not count as keyed. The transaction must not be Nothing because the weak
    ''' table rejects null keys.
    ''' </summary>
    Friend Shared Sub MarkKeyed(transaction As SqlTransaction, documentKeys As IEnumerable(Of KeyValuePair(Of Long, Long)))
        Dim scope As KeyedScope = Nothing
        If Not Scopes.TryGetValue(transaction, scope) Then
            scope = New KeyedScope()
            Scopes.Add(transaction, scope)
        End If
        If documentKeys IsNot Nothing Then
            For Each key In (From d In documentKeys Where d.Key > 0L AndAlso d.Value > 0L Order By d.Key, d.Value)
                scope.Held.Add(DocumentKey(key.Key, key.Value))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does nothing for legacy transactions. For keyed ones TryEnter finds the scope, so it skips
    ''' the gate and the probe.
    ''' </summary>
    Friend Shared Sub EnsureItems(connection As SqlConnection, transaction As SqlTransaction, items As IEnumerable(Of Long))
        If IsKeyed(transaction) Then TryEnter(connection, transaction, Nothing, items, Nothing, False)
    End Sub

    Friend Shared Sub EnsureAccounts(connection As SqlConnection, transaction As SqlTransaction, accounts As IEnumerable(Of Long))
        If IsKeyed(transaction) Then TryEnter(connection, transaction, Nothing, Nothing, accounts, False)
    End Sub

    ''' <summary>
    ''' Returns True without locking when the transaction is keyed, since it already holds the gate,
    ''' or when it runs under snapshot isolation. Otherwise it probes and takes the gate in
    ''' IntentShared mode with a 20 second wait. It returns False only when the database is not
    ''' eligible.
    ''' </summary>
    Friend Shared Function TryEnterRead(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        If IsKeyed(transaction) Then Return True
        If transaction IsNot Nothing AndAlso transaction.IsolationLevel = IsolationLevel.Snapshot Then Return True
        If Not KeyedAvailable(connection, transaction) Then Return False
        Using command As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'Sila.Invoice.InventoryPosting',@LockMode=N'IntentShared',@LockOwner=N'Transaction',@LockTimeout=20000; IF @r<0 THROW 51000,N'تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1;", connection, transaction)
            command.CommandTimeout = 30
            command.ExecuteNonQuery()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' SQL error 1205 marks the deadlock victim.
    ''' </summary>
    Friend Shared Function IsDeadlock(ex As Exception) As Boolean
        Return HasSqlNumber(ex, 1205)
    End Function

    ''' <summary>
    ''' Besides deadlocks, 3960 and 3961 are snapshot isolation failures that a retry may clear.
    ''' </summary>
    Friend Shared Function IsRetryable(ex As Exception) As Boolean
        Return HasSqlNumber(ex, 1205) OrElse HasSqlNumber(ex, 3960) OrElse HasSqlNumber(ex, 3961)
    End Function

    Friend Shared Function IsSnapshotUnavailable(ex As Exception) As Boolean
        Return HasSqlNumber(ex, 3952)
    End Function

    ''' <summary>
    ''' Walks the InnerException chain and checks every SqlError of each SqlException, so a wrapped
    ''' SQL error still matches.
    ''' </summary>
    Private Shared Function HasSqlNumber(ex As Exception, number As Integer) As Boolean
        While ex IsNot Nothing
            Dim sql = TryCast(ex, SqlException)
            If sql IsNot Nothing Then
                For Each err As SqlError In sql.Errors
                    If err.Number = number Then Return True
                Next
            End If
            ex = ex.InnerException
        End While
        Return False
    End Function

    ''' <summary>
    ''' Time of the last background enable attempt per connection string. It is used as its own
    ''' lock.
    ''' </summary>
    Private Shared ReadOnly EnableAttempts As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Probes on a new connection with no transaction. When the database is not eligible, it starts
    ''' at most one background TryEnableSnapshotIsolation per connection string every 10 minutes and
    ''' still returns False. A success there clears the cache, so the next probe reflects it.
    ''' </summary>
    Friend Shared Function KeyedAvailable(connectionString As String) As Boolean
        If ForceLegacy OrElse String.IsNullOrWhiteSpace(connectionString) Then Return False
        Dim available As Boolean
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            available = KeyedAvailable(connection, Nothing)
        End Using
        If Not available Then
            Dim attempt As Boolean
            SyncLock EnableAttempts
                ' The first attempt for a connection string always proceeds, and the time is
                ' recorded before the task starts.
                attempt = Not EnableAttempts.TryGetValue(connectionString, Nothing) OrElse (DateTime.UtcNow - EnableAttempts(connectionString)) > TimeSpan.FromMinutes(10)
                If attempt Then EnableAttempts(connectionString) = DateTime.UtcNow
            End SyncLock
            If attempt Then Task.Run(Sub() TryEnableSnapshotIsolation(connectionString))
        End If
        Return available
    End Function

    ''' <summary>
    ''' Returns True at once if snapshot state is already 1. Otherwise it issues the ALTER and reads
    ''' the state again, clearing the cache only when it reads 1. Any exception, such as missing
    ''' permission, yields False.
    ''' </summary>
    Public Shared Function TryEnableSnapshotIsolation(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using state As New SqlCommand("SELECT CONVERT(int,snapshot_isolation_state) FROM sys.databases WHERE database_id=DB_ID()", connection)
                    If Convert.ToInt32(state.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) = 1 Then Return True
                End Using
                Using enable As New SqlCommand("ALTER DATABASE CURRENT SET ALLOW_SNAPSHOT_ISOLATION ON", connection)
                    enable.CommandTimeout = 20
                    enable.ExecuteNonQuery()
                End Using
                Using state As New SqlCommand("SELECT CONVERT(int,snapshot_isolation_state) FROM sys.databases WHERE database_id=DB_ID()", connection)
                    Dim ready = Convert.ToInt32(state.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) = 1
                    If ready Then ForgetAvailability()
                    Return ready
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True if the option is already on. Otherwise it clears the connection pool for this
    ''' string so idle pooled sessions close. The ALTER is attempted only when no other session uses
    ''' the database, and NO_WAIT makes it fail at once rather than wait. That failure is caught and
    ''' returns False.
    ''' </summary>
    Public Shared Function TryEnableReadCommittedSnapshot(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Try
            Dim builder As New SqlConnectionStringBuilder(connectionString)
            Using connection As New SqlConnection(builder.ConnectionString)
                connection.Open()
                Using state As New SqlCommand("SELECT CONVERT(int,is_read_committed_snapshot_on) FROM sys.databases WHERE database_id=DB_ID()", connection)
                    If Convert.ToInt32(state.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) = 1 Then Return True
                End Using
                SqlConnection.ClearPool(connection)
            End Using
            ' Without pooling, this session is not kept in a pool afterwards. @@SPID excludes it
            ' from the session count.
            builder.Pooling = False
            Using connection As New SqlConnection(builder.ConnectionString)
                connection.Open()
                Using sessions As New SqlCommand("SELECT COUNT(*) FROM sys.dm_exec_sessions WHERE database_id=DB_ID() AND session_id<>@@SPID", connection)
                    If Convert.ToInt32(sessions.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) <> 0 Then Return False
                End Using
                Using enable As New SqlCommand("ALTER DATABASE CURRENT SET READ_COMMITTED_SNAPSHOT ON WITH NO_WAIT", connection)
                    enable.CommandTimeout = 15
                    enable.ExecuteNonQuery()
                End Using
            End Using
            ForgetAvailability()
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
