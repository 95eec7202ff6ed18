' Generates and installs SQL Server triggers that copy the keys of changed business rows into the
' branch outbox table, and removes them again. EnsureCapture does the install in one transaction
' under an exclusive application lock. It first checks the '#'/0 version row and the count of
' enabled triggers, and only when either falls short does it drop and recreate the triggers, add
' missing outbox columns and enqueue rows above each watermark that existed before the triggers.
' The SQL builders produce trigger bodies that do nothing without the server table or a guard
' watermark, reject changes to Frozen rows, and then bump an existing outbox row or insert a new
' one. RenewReaderJudgement uses the '#'/1 row to re-queue built rows once per reader version.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaBranchOutbox

#Region "Trigger bodies"

    ''' <summary>
    ''' Builds the trigger text for one BornSpec. First throws if no spec has that table name, so
    ''' callers pass names taken from BornSpecs. Only inserts, deletes and updates that change a
    ''' travel column, with keys above the watermark, reach the outbox.
    ''' </summary>
    Friend Shared Function BornTriggerSql(ByVal table As String) As String
        Dim s As BornSpec = BornSpecs.First(Function(x) x.Table = table)
        Dim keyColumn As String = s.Key
        ' INTERSECT treats two NULLs as equal, so this test is true only when some travel value
        ' really differs; for Travels {"A","B"} it reads NOT EXISTS (SELECT i.[A], i.[B] INTERSECT
        ' SELECT d.[A], d.[B]). It refers to the aliases i and d, so every query that embeds it
        ' must join inserted as i and deleted as d.
        Dim sameLetters As String =
            "NOT EXISTS (SELECT " & String.Join(", ", s.Travels.Select(Function(c) "i.[" & c & "]")) &
            " INTERSECT SELECT " & String.Join(", ", s.Travels.Select(Function(c) "d.[" & c & "]")) & ")"

        Dim b As New System.Text.StringBuilder()
        ' The trigger name is TriggerPrefix plus the table name, while EnsureCapture drops by the
        ' literal TR_SilaBranchOutbox_ name; the two must resolve to the same object for the
        ' drop-then-create sequence to succeed.
        b.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append(s.Table) _
         .Append(" ON dbo.").Append(s.Table).Append(" AFTER INSERT, UPDATE, DELETE AS").Append(vbLf)
        b.Append("BEGIN").Append(vbLf)
        b.Append("  SET NOCOUNT ON;").Append(vbLf)
        ' When the branch server table is absent, the trigger returns before touching anything, so
        ' the table being captured keeps working with no outbox.
        b.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL RETURN;").Append(vbLf)
        b.Append("  DECLARE @w bigint = (SELECT TOP(1) ").Append(s.MarkColumn).Append(" FROM dbo.").Append("TblSilaBranchGuard").Append(" WHERE Id = 1);").Append(vbLf)
        ' A missing guard row, or a NULL in this family's mark column, also turns capture off.
        b.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        'Home-segment force-reject : a row that has already gone home (Frozen)
        'may not be deleted, nor may its travel columns change. Edits that leave
        'the travel columns alone stay legal. THROW on the statement aborts the
        'whole transaction.
        b.Append("  IF EXISTS (SELECT 1 FROM deleted d JOIN dbo.").Append(TableName).Append(" o ON o.Family = '").Append(s.Family).Append("' AND o.KeyId = d.").Append(keyColumn).Append(" AND o.Frozen = 1").Append(vbLf)
        b.Append("             LEFT JOIN inserted i ON i.").Append(keyColumn).Append(" = d.").Append(keyColumn).Append(vbLf)
        ' A missing inserted match means the frozen row is being deleted; otherwise the
        ' travel-column test catches an update that changes what travels.
        b.Append("             WHERE i.").Append(keyColumn).Append(" IS NULL OR ").Append(sameLetters).Append(")").Append(vbLf)
        ' Single quotes in AnsweredLine are doubled so the text stays inside the N'...' literal of
        ' the THROW.
        b.Append("    THROW ").Append((50741).ToString(Inv)).Append(", N'").Append(AnsweredLine.Replace("'", "''")).Append("', 1;").Append(vbLf)
        ' The two inserts below cannot collide on the primary key: the first needs a matching
        ' inserted row and the second needs none.
        b.Append("  DECLARE @k TABLE (K bigint NOT NULL PRIMARY KEY);").Append(vbLf)
        b.Append("  INSERT @k (K) SELECT i.").Append(keyColumn).Append(" FROM inserted i LEFT JOIN deleted d ON d.").Append(keyColumn).Append(" = i.").Append(keyColumn).Append(vbLf)
        ' With @w = 100, inserting key 101 queues it, inserting key 90 does not, and an update of
        ' key 101 that only touches non-travel columns is skipped.
        b.Append("    WHERE i.").Append(keyColumn).Append(" > @w AND (d.").Append(keyColumn).Append(" IS NULL OR ").Append(sameLetters).Append(");").Append(vbLf)
        b.Append("  INSERT @k (K) SELECT d.").Append(keyColumn).Append(" FROM deleted d LEFT JOIN inserted i ON i.").Append(keyColumn).Append(" = d.").Append(keyColumn).Append(vbLf)
        ' Deletes are captured only for keys above the watermark and only when no inserted row
        ' carries the same key.
        b.Append("    WHERE d.").Append(keyColumn).Append(" > @w AND i.").Append(keyColumn).Append(" IS NULL;").Append(vbLf)
        b.Append("  IF NOT EXISTS (SELECT 1 FROM @k) RETURN;").Append(vbLf)
        ' Re-capturing an existing outbox row raises ChangeNo by one, so a row already built at
        ' the old number is seen as changed again.
        b.Append("  UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(s.Family).Append("' AND o.KeyId = k.K;").Append(vbLf)
        ' Existing keys are bumped by the UPDATE above; the INSERT below only
        ' brings the missing keys into existence.
        b.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT '").Append(s.Family) _
         .Append("', k.K FROM @k k").Append(vbLf)
        ' The NOT EXISTS check keeps (Family, KeyId) unique when the key already had an outbox row
        ' before this statement.
        b.Append("    WHERE NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '").Append(s.Family).Append("' AND o.KeyId = k.K);").Append(vbLf)
        b.Append("END")
        Return b.ToString()
    End Function

    ''' <summary>
    ''' Builds the trigger for the memo table under family J. Unlike the Born triggers, any change
    ''' to a memo above the watermark is queued, and the trigger also keeps ReadyUtc in step with
    ''' the Approved status.
    ''' </summary>
    Friend Shared Function MemoTriggerSql() As String
        Const t As String = "TblItemJardMemo"
        Const f As String = "J"   ' jard family, keyed by JardSessionID
        Dim b As New System.Text.StringBuilder()
        b.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append(t & " ON dbo." & t & " AFTER INSERT, UPDATE, DELETE AS").Append(vbLf)
        b.Append("BEGIN").Append(vbLf)
        b.Append("  SET NOCOUNT ON;").Append(vbLf)
        b.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL RETURN;").Append(vbLf)
        b.Append("  DECLARE @w bigint = (SELECT TOP(1) JardMemoWatermark FROM dbo.").Append("TblSilaBranchGuard").Append(" WHERE Id = 1);").Append(vbLf)
        b.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        'Home-segment force-reject : a memo that has already gone home (Frozen)
        'may not be deleted, nor may its status or Del flag change. THROW on the
        'statement aborts the whole transaction.
        b.Append("  IF EXISTS (SELECT 1 FROM deleted d JOIN dbo.").Append(TableName).Append(" o ON o.Family = '").Append(f).Append("' AND o.KeyId = d.JardSessionID AND o.Frozen = 1").Append(vbLf)
        b.Append("             LEFT JOIN inserted i ON i.JardSessionID = d.JardSessionID").Append(vbLf)
        ' NULL status compares as empty text and NULL Del compares as 0, so a change between NULL
        ' and a value still counts as a change.
        b.Append("             WHERE i.JardSessionID IS NULL OR ISNULL(i.SessionStatus, N'') <> ISNULL(d.SessionStatus, N'') OR ISNULL(i.Del, 0) <> ISNULL(d.Del, 0))").Append(vbLf)
        b.Append("    THROW ").Append((50741).ToString(Inv)).Append(", N'").Append(AnsweredLine.Replace("'", "''")).Append("', 1;").Append(vbLf)
        b.Append("  DECLARE @k TABLE (K bigint NOT NULL PRIMARY KEY);").Append(vbLf)
        b.Append("  INSERT @k (K) SELECT JardSessionID FROM inserted WHERE JardSessionID > @w").Append(vbLf)
        ' An update puts the same key in both inserted and deleted; UNION removes the duplicate
        ' before it reaches the primary key of @k.
        b.Append("  UNION SELECT JardSessionID FROM deleted WHERE JardSessionID > @w;").Append(vbLf)
        b.Append("  IF NOT EXISTS (SELECT 1 FROM @k) RETURN;").Append(vbLf)
        b.Append("  UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(f).Append("' AND o.KeyId = k.K;").Append(vbLf)
        ' Stamp ReadyUtc once when a memo becomes Approved; clear it when it
        ' leaves Approved.
        b.Append("  UPDATE o SET ReadyUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(f).Append("' AND o.KeyId = k.K").Append(vbLf)
        b.Append("    JOIN inserted i2 ON i2.JardSessionID = k.K JOIN deleted d2 ON d2.JardSessionID = k.K").Append(vbLf)
        ' Joining both inserted and deleted limits this to updates. The o.ReadyUtc IS NULL test
        ' keeps an earlier stamp from being moved.
        b.Append("    WHERE ISNULL(d2.SessionStatus, N'') <> N'Approved' AND ISNULL(i2.SessionStatus, N'') = N'Approved' AND ISNULL(i2.Del, 0) = 0 AND o.ReadyUtc IS NULL;").Append(vbLf)
        b.Append("  UPDATE o SET ReadyUtc = NULL FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(f).Append("' AND o.KeyId = k.K").Append(vbLf)
        b.Append("    JOIN inserted i2 ON i2.JardSessionID = k.K JOIN deleted d2 ON d2.JardSessionID = k.K").Append(vbLf)
        ' Leaving Approved clears the stamp whatever the Del flag holds.
        b.Append("    WHERE ISNULL(d2.SessionStatus, N'') = N'Approved' AND ISNULL(i2.SessionStatus, N'') <> N'Approved';").Append(vbLf)
        ' This runs after the two ReadyUtc updates, so those touched only outbox rows that already
        ' existed. A new row takes ReadyUtc from the memo's current state.
        b.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId, ReadyUtc) SELECT '").Append(f).Append("', k.K,").Append(vbLf)
        b.Append("    CASE WHEN ISNULL(h.SessionStatus, N'') = N'Approved' AND ISNULL(h.Del, 0) = 0 THEN SYSUTCDATETIME() END FROM @k k").Append(vbLf)
        ' The left join leaves h empty for a deleted memo, which makes the CASE yield NULL.
        b.Append("    LEFT JOIN dbo.TblItemJardMemo h ON h.JardSessionID = k.K").Append(vbLf)
        b.Append("    WHERE NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '").Append(f).Append("' AND o.KeyId = k.K);").Append(vbLf)
        b.Append("END")
        Return b.ToString()
    End Function

    ''' <summary>
    ''' A Born trigger is wanted only when its table exists and the guard table has the spec's mark
    ''' column; COL_LENGTH gives NULL when either the table or the column is missing.
    ''' </summary>
    Private Shared Function BornTriggerWanted(ByVal connection As SqlConnection,
                                              ByVal transaction As SqlTransaction, ByVal spec As BornSpec) As Boolean
        Using command = New SqlClient.SqlCommand(
            "SELECT CASE WHEN OBJECT_ID(N'dbo." & spec.Table & "', N'U') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblSilaBranchGuard', N'" & spec.MarkColumn & "') IS NOT NULL THEN 1 ELSE 0 END",
            connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), Inv) = 1
        End Using
    End Function

#End Region

#Region "Install"

    ''' <summary>
    ''' Treats capture as installed only when the version row's ChangeNo equals 9. A missing outbox
    ''' table or a missing version row yields 0 and so returns False. The transaction is optional so
    ''' the check can run inside EnsureCapture's transaction.
    ''' </summary>
    Public Shared Function CaptureInstalled(ByVal connection As SqlConnection,
                                            Optional ByVal transaction As SqlTransaction = Nothing) As Boolean
        ' Tag = ChangeNo of the dedicated version row (KeyId 0).
        Using command = New SqlClient.SqlCommand(
            "IF OBJECT_ID(N'dbo.TblSilaBranchOutbox', N'U') IS NULL SELECT CAST(0 AS bigint) ELSE " &
            "SELECT ISNULL((SELECT TOP(1) ChangeNo FROM dbo.TblSilaBranchOutbox " &
            "WHERE Family = '#' AND KeyId = 0), 0)", connection, transaction) With {.CommandTimeout = 15}
            ' 9 must equal the @v value that EnsureCapture writes into the version row, or every
            ' call would reinstall.
            Return Convert.ToInt64(command.ExecuteScalar(), Inv) = 9L
        End Using
    End Function

    ''' <summary>
    ''' Returns False, after rolling back, when no branch server identity can be read, and True
    ''' after a commit otherwise. Any exception leaves the transaction uncommitted, so disposing it
    ''' rolls back every drop and create made so far.
    ''' </summary>
    Public Shared Function EnsureCapture(ByVal connectionString As String) As Boolean
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction()
                ' The lock is owned by the transaction, so it is held until commit or rollback.
                ' sp_getapplock returns a negative code on timeout or failure, which becomes error
                ' 51000.
                Exec(connection, transaction,
                     "DECLARE @r int; EXEC @r = sys.sp_getapplock @Resource = N'Sila.BranchOutbox', " &
                     "@LockMode = N'Exclusive', @LockOwner = N'Transaction', @LockTimeout = 15000; " &
                     "IF @r < 0 THROW 51000, N'busy', 1;")
                Dim identity As VelratoBranchServerRow = VelratoBranchServerStore.TryRead(connection, transaction)
                If identity Is Nothing Then transaction.Rollback() : Return False
                ' Installed means the version row is current and at least as many enabled capture
                ' triggers exist as RequiredTriggers expects; one disabled or dropped trigger
                ' sends the call down the full reinstall.
                If CaptureInstalled(connection, transaction) AndAlso
                   TriggerCount(connection, transaction) >= RequiredTriggers(connection, transaction) Then
                    ' Up-to-date install: only the reader judgement and the draft memos are renewed.
                    RenewReaderJudgement(connection, transaction)
                    RejudgeDraftMemosOnce(connection, transaction)
                    transaction.Commit() : Return True
                End If
                Exec(connection, transaction, CreateOutboxTableSql)
                Exec(connection, transaction, CreateReleasedTableSql)
                Exec(connection, transaction, SilaBranchMode.CreateTouchTableSql)
                ' Adds VoidSeq and ReadyUtc to an outbox table that exists without them; both
                ' statements do nothing once the columns are there.
                Exec(connection, transaction,
                     "IF OBJECT_ID(N'dbo.TblSilaBranchOutbox', N'U') IS NOT NULL AND " &
                     "COL_LENGTH(N'dbo.TblSilaBranchOutbox', N'VoidSeq') IS NULL " &
                     "ALTER TABLE dbo.TblSilaBranchOutbox ADD VoidSeq bigint NULL;")
                Exec(connection, transaction,
                     "IF OBJECT_ID(N'dbo.TblSilaBranchOutbox', N'U') IS NOT NULL AND " &
                     "COL_LENGTH(N'dbo.TblSilaBranchOutbox', N'ReadyUtc') IS NULL " &
                     "ALTER TABLE dbo.TblSilaBranchOutbox ADD ReadyUtc datetime2 NULL;")
                For Each spec As CaptureSpec In Specs
                    Dim presentColumns As New List(Of String)()
                    Using command = New SqlClient.SqlCommand(
                        "SELECT name FROM sys.columns WHERE object_id = OBJECT_ID(N'dbo." & spec.Table & "', N'U')",
                        connection, transaction)
                        Using reader = command.ExecuteReader()
                            ' An empty column list means the table does not exist, since OBJECT_ID
                            ' returns NULL for it.
                            While reader.Read() : presentColumns.Add(reader.GetString(0)) : End While
                        End Using
                    End Using
                    If presentColumns.Count = 0 Then
                        ' A missing table is fatal only for specs marked Required; other specs are
                        ' skipped without a trigger.
                        If spec.Required Then Throw New InvalidOperationException("Branch outbox: table not found: " & spec.Table)
                        Continue For
                    End If
                    ' CREATE TRIGGER fails when the name is taken, so each trigger is dropped
                    ' first and rebuilt from the columns present now.
                    Exec(connection, transaction,
                         "IF OBJECT_ID(N'dbo.TR_SilaBranchOutbox_" & spec.Table & "', N'TR') IS NOT NULL " &
                         "DROP TRIGGER dbo.TR_SilaBranchOutbox_" & spec.Table & ";")
                    Exec(connection, transaction, TriggerSql(spec.Table, presentColumns))
                Next
                ' Shared card tables. The CardBefore table is created in the same
                ' transaction, so the card triggers never miss it.
                Exec(connection, transaction, CreateCardBeforeTableSql)
                For Each card As CardTableSpec In CardSpecs
                    ' The card trigger builder receives each column with its type name, looked up
                    ' without regard to case.
                    Dim present As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    Using command = New SqlClient.SqlCommand(
                        "SELECT c.name, t.name typ FROM sys.columns c JOIN sys.types t ON t.user_type_id = c.user_type_id " &
                        "WHERE c.object_id = OBJECT_ID(N'dbo." & card.Table & "', N'U')", connection, transaction)
                        Using reader = command.ExecuteReader()
                            While reader.Read() : present(reader.GetString(0)) = reader.GetString(1) : End While
                        End Using
                    End Using
                    If present.Count = 0 Then Continue For
                    Exec(connection, transaction,
                         "IF OBJECT_ID(N'dbo.TR_SilaBranchOutbox_" & card.Table & "', N'TR') IS NOT NULL " &
                         "DROP TRIGGER dbo.TR_SilaBranchOutbox_" & card.Table & ";")
                    Exec(connection, transaction, CardTriggerSql(card.Table, present))
                Next
                If TableExists(connection, transaction, "TblUnity") Then
                    Exec(connection, transaction,
                         "IF OBJECT_ID(N'dbo.TR_SilaBranchOutbox_TblUnity', N'TR') IS NOT NULL " &
                         "DROP TRIGGER dbo.TR_SilaBranchOutbox_TblUnity;")
                    Exec(connection, transaction, UnityTriggerSql())
                End If
                If TableExists(connection, transaction, "TblBarcode") Then
                    Exec(connection, transaction,
                         "IF OBJECT_ID(N'dbo.TR_SilaBranchOutbox_TblBarcode', N'TR') IS NOT NULL " &
                         "DROP TRIGGER dbo.TR_SilaBranchOutbox_TblBarcode;")
                    ' The barcode trigger is built with or without SubPackCode depending on
                    ' whether that column exists.
                    Exec(connection, transaction, BarcodeTriggerSql(ColumnExists(connection, transaction, "TblBarcode", "SubPackCode")))
                End If
                EnsureShiftCapture(connection, transaction)

                For Each born As BornSpec In BornSpecs
                    Exec(connection, transaction,
                         "IF OBJECT_ID(N'dbo.TR_SilaBranchOutbox_" & born.Table & "', N'TR') IS NOT NULL " &
                         "DROP TRIGGER dbo.TR_SilaBranchOutbox_" & born.Table & ";")
                    ' The Born trigger is always dropped, but it is recreated only when
                    ' BornTriggerWanted holds, so a guard table without the mark column leaves
                    ' this table uncaptured.
                    If BornTriggerWanted(connection, transaction, born) Then
                        ' The backlog statement that follows runs through EXEC, so it is compiled
                        ' only when it runs; doubled quotes inside it produce the single-quoted
                        ' family letter.
                        Exec(connection, transaction, BornTriggerSql(born.Table))
                        ' Backlog: rows above the watermark that existed before the trigger.
                        Exec(connection, transaction,
                             "EXEC(N'INSERT dbo.TblSilaBranchOutbox (Family, KeyId) " &
                             "SELECT ''" & born.Family & "'', t." & born.Key & " " &
                             "FROM dbo." & born.Table & " t " &
                             "CROSS JOIN dbo.TblSilaBranchGuard g " &
                             "WHERE g.Id = 1 AND g." & born.MarkColumn & " IS NOT NULL " &
                             "AND t." & born.Key & " > g." & born.MarkColumn & " " &
                             "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = ''" & born.Family & "'' AND o.KeyId = t." & born.Key & ")');")
                    End If
                Next

                InstallWorkOrderCapture(connection, transaction)

                ' The owned-capture install receives the identity's SeedStamp.
                InstallOwnedCapture(connection, transaction, identity.SeedStamp)

                If TableExists(connection, transaction, "TblItemJardMemo") Then
                    Exec(connection, transaction,
                         "IF OBJECT_ID(N'dbo.TR_SilaBranchOutbox_TblItemJardMemo', N'TR') IS NOT NULL " &
                         "DROP TRIGGER dbo.TR_SilaBranchOutbox_TblItemJardMemo;")
                    Exec(connection, transaction, MemoTriggerSql())
                End If
                ' One batch enqueues the backlog for each family and then writes the version
                ' marker. Every insert skips keys already in the outbox, so running it again adds
                ' nothing twice.
                Using command = New SqlClient.SqlCommand(
                    "INSERT dbo.TblSilaBranchOutbox (Family, KeyId) SELECT 'F', x.IDNumber FROM dbo.TblFatora x WHERE @f >= 0 AND x.IDNumber > @f " &
                    "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = 'F' AND o.KeyId = x.IDNumber); " &
                    "INSERT dbo.TblSilaBranchOutbox (Family, KeyId) SELECT 'E', x.IDNumber FROM dbo.TblEsal x WHERE @e >= 0 AND x.IDNumber > @e " &
                    "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = 'E' AND o.KeyId = x.IDNumber); " &
                    "INSERT dbo.TblSilaBranchOutbox (Family, KeyId) SELECT 'Q', x.QaidID FROM dbo.TblQaidNo x WHERE @q >= 0 AND x.QaidID > @q " &
                    "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = 'Q' AND o.KeyId = x.QaidID); " &
                    "IF OBJECT_ID(N'dbo.TblFinancialTxn', N'U') IS NOT NULL " &
                    "INSERT dbo.TblSilaBranchOutbox (Family, KeyId) SELECT 'T', x.IDNumber FROM dbo.TblFinancialTxn x " &
                    "WHERE @t >= 0 AND x.IDNumber > @t " &
                    "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = 'T' AND o.KeyId = x.IDNumber); " &
                    "IF OBJECT_ID(N'dbo.TblSilaBranchGuard', N'U') IS NOT NULL BEGIN " &
                    "SELECT @a = TreeWatermark, @i = ItemWatermark FROM dbo.TblSilaBranchGuard WHERE Id = 1; " &
                    "INSERT dbo.TblSilaBranchOutbox (Family, KeyId) SELECT 'A', x.TreeID FROM dbo.TblTree x WHERE @a >= 0 AND x.TreeID > @a " &
                    "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = 'A' AND o.KeyId = x.TreeID); " &
                    "INSERT dbo.TblSilaBranchOutbox (Family, KeyId) SELECT 'I', x.ItemID FROM dbo.TblItem x WHERE @i >= 0 AND x.ItemID > @i " &
                    "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = 'I' AND o.KeyId = x.ItemID); " &
                    "END; " &
                    "IF OBJECT_ID(N'dbo.TblItemJardMemo', N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblSilaBranchGuard', N'U') IS NOT NULL " &
                    "INSERT dbo.TblSilaBranchOutbox (Family, KeyId, ReadyUtc) SELECT 'J', m.JardSessionID, " &
                    "CASE WHEN ISNULL(m.SessionStatus, N'Draft') = N'Approved' AND ISNULL(m.Del, 0) = 0 THEN SYSUTCDATETIME() END " &
                    "FROM dbo.TblItemJardMemo m CROSS JOIN (SELECT TOP(1) JardMemoWatermark mw FROM dbo.TblSilaBranchGuard WHERE Id = 1) g " &
                    "WHERE g.mw IS NOT NULL AND m.JardSessionID > g.mw " &
                    "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = 'J' AND o.KeyId = m.JardSessionID); " &
                    "UPDATE dbo.TblSilaBranchOutbox SET ChangeNo = @v, LastUtc = SYSUTCDATETIME() WHERE Family = '#' AND KeyId = 0; " &
                    "IF @@ROWCOUNT = 0 INSERT dbo.TblSilaBranchOutbox (Family, KeyId, ChangeNo, BuiltChangeNo, State) " &
                    "VALUES ('#', 0, @v, @v, " & (2).ToString(Inv) & "); " &
                    "IF @cv <> '' AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox WHERE Family = '#' AND KeyId = " & (1L).ToString(Inv) & ") " &
                    "INSERT dbo.TblSilaBranchOutbox (Family, KeyId, ChangeNo, BuiltChangeNo, State, Reason) " &
                    "VALUES ('#', " & (1L).ToString(Inv) & ", 1, 1, " & (2).ToString(Inv) & ", @cv);",
                    connection, transaction) With {.CommandTimeout = 300}
                    ' The '#'/1 row is created with the program version in Reason only when the
                    ' trimmed version is non-empty and no such row exists. Its ChangeNo 1 then
                    ' differs from the reader version, so the following RenewReaderJudgement call
                    ' re-queues built rows.
                    command.Parameters.Add("@cv", SqlDbType.VarChar, 40).Value = CType(VelratoBranchServerStore.Cut(If(identity.ProgramVersion, String.Empty).Trim(), 40), Object)
                    ' A negative watermark switches its family's backlog off through the @f >= 0
                    ' style tests.
                    command.Parameters.Add("@f", SqlDbType.BigInt).Value = CType(identity.FatoraWatermark, Object)
                    command.Parameters.Add("@e", SqlDbType.BigInt).Value = CType(identity.EsalWatermark, Object)
                    command.Parameters.Add("@q", SqlDbType.BigInt).Value = CType(identity.QaidWatermark, Object)
                    command.Parameters.Add("@t", SqlDbType.BigInt).Value = CType(identity.FinancialTxnWatermark, Object)
                    ' @a and @i start at 0 but are overwritten from the guard row. With no Id = 1
                    ' row they stay 0 and every tree and item key above 0 is queued; a NULL
                    ' watermark makes @a >= 0 unknown, so nothing is queued.
                    command.Parameters.Add("@a", SqlDbType.BigInt).Value = 0
                    command.Parameters.Add("@i", SqlDbType.BigInt).Value = 0
                    ' @v becomes the version row's ChangeNo, the same 9 that CaptureInstalled
                    ' looks for.
                    command.Parameters.Add("@v", SqlDbType.BigInt).Value = 9L
                    command.ExecuteNonQuery()
                End Using
                RenewReaderJudgement(connection, transaction)
                RejudgeDraftMemosOnce(connection, transaction)
                transaction.Commit() : Return True
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Counts enabled object-level triggers whose names begin with TR_SilaBranchOutbox_; [_] makes
    ''' the underscore literal instead of a LIKE wildcard.
    ''' </summary>
    Private Shared Function TriggerCount(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction) As Integer
        Using command = New SqlClient.SqlCommand(
            "SELECT COUNT(*) FROM sys.triggers WHERE parent_class = 1 AND is_disabled = 0 AND " &
            "name LIKE N'TR[_]SilaBranchOutbox[_]%'", connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), Inv)
        End Using
    End Function

    Private Shared Function TableExists(ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction, ByVal table As String) As Boolean
        Using command = New SqlClient.SqlCommand(
            "SELECT CASE WHEN OBJECT_ID(N'dbo." & table & "', N'U') IS NULL THEN 0 ELSE 1 END",
            connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), Inv) = 1
        End Using
    End Function

    ''' <summary>
    ''' Expects one trigger per existing CaptureSpec table, Required or not, and one per existing
    ''' runtime table in the fixed list. It then adds one per wanted BornSpec, plus the work-order
    ''' and owned counts. For example, 4 spec tables, 6 of the 7 runtime tables and 2 wanted Born
    ''' specs give 12 before those two additions.
    ''' </summary>
    Private Shared Function RequiredTriggers(ByVal connection As SqlConnection,
                                             ByVal transaction As SqlTransaction) As Integer
        Dim count As Integer = 0
        For Each spec As CaptureSpec In Specs
            Using command = New SqlClient.SqlCommand(
                "SELECT CASE WHEN OBJECT_ID(N'dbo." & spec.Table & "', N'U') IS NULL THEN 0 ELSE 1 END",
                connection, transaction)
                count += Convert.ToInt32(command.ExecuteScalar(), Inv)
            End Using
        Next
        For Each runtimeFamilyTable As String In {"TblTree", "TblItem", "TblUnity", "TblBarcode",
                                                  "TblUserShift", "TblUserShiftMember", "TblItemJardMemo"}
            Using command = New SqlClient.SqlCommand(
                "SELECT CASE WHEN OBJECT_ID(N'dbo." & runtimeFamilyTable & "', N'U') IS NULL THEN 0 ELSE 1 END",
                connection, transaction)
                count += Convert.ToInt32(command.ExecuteScalar(), Inv)
            End Using
        Next
        For Each born As BornSpec In BornSpecs
            If BornTriggerWanted(connection, transaction, born) Then count += 1
        Next
        Return count + RequiredWorkOrderTriggers(connection, transaction) + OwnedRequiredTriggers(connection, transaction)
    End Function

    ' Removes every capture trigger and the three branch tables.
    Friend Shared Sub RemoveCapture(ByVal connectionString As String)
        ' Each statement runs without a transaction and is guarded by an existence check, so a
        ' failure part way keeps the earlier drops, and a second call continues from there.
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            For Each spec As CaptureSpec In Specs
                Exec(connection, Nothing,
                     "IF OBJECT_ID(N'dbo.TR_SilaBranchOutbox_" & spec.Table & "', N'TR') IS NOT NULL " &
                     "DROP TRIGGER dbo.TR_SilaBranchOutbox_" & spec.Table & ";")
            Next
            For Each triggerTable As String In {"TblTree", "TblItem", "TblUnity", "TblBarcode",
                                                "TblItemCategory", "TblPartyLink", "TblItemJardMemo"}
                Exec(connection, Nothing,
                     "IF OBJECT_ID(N'dbo.TR_SilaBranchOutbox_" & triggerTable & "', N'TR') IS NOT NULL " &
                     "DROP TRIGGER dbo.TR_SilaBranchOutbox_" & triggerTable & ";")
            Next

            RemoveShiftCapture(connection)
            RemoveWorkOrderCapture(connection)
            RemoveOwnedCapture(connection)
            ' The tables go last, after the triggers that write into the outbox have been removed.
            Exec(connection, Nothing, "IF OBJECT_ID(N'dbo.TblSilaBranchOutbox', N'U') IS NOT NULL DROP TABLE dbo.TblSilaBranchOutbox;")
            Exec(connection, Nothing, "IF OBJECT_ID(N'dbo.TblSilaBranchCardBefore', N'U') IS NOT NULL DROP TABLE dbo.TblSilaBranchCardBefore;")
            Exec(connection, Nothing, "IF OBJECT_ID(N'dbo.TblSilaBranchReleased', N'U') IS NOT NULL DROP TABLE dbo.TblSilaBranchReleased;")
        End Using
    End Sub

    ''' <summary>
    ''' Swallows any failure from EnsureCapture and writes the exception type and message to Trace.
    ''' The True/False result is discarded, so a missing identity passes silently.
    ''' </summary>
    Friend Shared Sub EnsureCaptureQuietly(ByVal connectionString As String)
        Try
            EnsureCapture(connectionString)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("Branch outbox capture: " & ex.GetType().Name & ": " & ex.Message)
        End Try
    End Sub

    ' Once per reader version: every Built row is bumped so the reader takes it
    ' again. Returns the number of rows judged again.
    Friend Shared Function RenewReaderJudgement(ByVal connection As SqlConnection,
                                                ByVal transaction As SqlTransaction) As Integer
        ' The '#'/1 row's ChangeNo holds the reader version last applied; a missing row counts as
        ' 0. Only rows in State 3 with BuiltChangeNo equal to ChangeNo are bumped: ChangeNo 7 and
        ' BuiltChangeNo 7 becomes 8, while rows whose numbers already differ keep their values.
        ' The marker is then set to the version, so a second call with the same version bumps
        ' nothing and returns 0.
        Using command = New SqlClient.SqlCommand(
            "DECLARE @seen bigint = (SELECT TOP(1) ChangeNo FROM dbo.TblSilaBranchOutbox " &
            "WHERE Family = '#' AND KeyId = 1); " &
            "DECLARE @v bigint = @version, @n bigint = 0; " &
            "IF @seen IS NULL SET @seen = 0; " &
            "IF @seen <> @v BEGIN " &
            "UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
            "FROM dbo.TblSilaBranchOutbox o " &
            "WHERE o.Family <> '#' AND o.State = " & (3).ToString(Inv) & " " &
            "AND o.BuiltChangeNo = o.ChangeNo; " &
            "SET @n = @@ROWCOUNT; " &
            "UPDATE dbo.TblSilaBranchOutbox SET ChangeNo = @v, LastUtc = SYSUTCDATETIME() " &
            "WHERE Family = '#' AND KeyId = 1; " &
            "IF @@ROWCOUNT = 0 INSERT dbo.TblSilaBranchOutbox (Family, KeyId, ChangeNo, BuiltChangeNo, State) " &
            "VALUES ('#', 1, @v, @v, " & (2).ToString(Inv) & "); " &
            "END SELECT @n;",
            connection, transaction) With {.CommandTimeout = 60}
            ' Raising this constant is what triggers one more re-judgement of every built row on
            ' the next install call.
            command.Parameters.Add("@version", SqlDbType.BigInt).Value = CType(5L, Object)
            Dim captured As Object = command.ExecuteScalar()
            ' The batch always ends with SELECT @n; a NULL or missing value still maps to 0.
            Return If(captured Is Nothing OrElse IsDBNull(captured), 0, Convert.ToInt32(captured, Inv))
        End Using
    End Function

#End Region

End Class
