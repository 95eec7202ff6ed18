' Installs, removes and checks SQL Server triggers that make a reference database refuse writes
' and schema changes unless the session's context begins with a stored guard key. Apply opens a
' session and hands it to ApplyOn. ApplyOn reads the key, reconciles one AFTER trigger per guarded
' table and one database-scope DDL trigger against what the catalog already holds, and counts the
' outcome in a result object. Remove drops the prefixed table triggers and the DDL trigger. Verify
' tests the installed guard with zero-row write probes and a schema-change probe: guarded objects
' must fail with the fixed error number and allow-listed tables must succeed. Each public entry
' point turns cancellation into a Cancelled status and any other exception into Failed, keeping
' the first line of the message.
Imports System.Globalization
Imports System.Threading
Imports System.Data.SqlClient

Public NotInheritable Class SilaReferenceGuard

    ''' <summary>
    ''' Both triggers throw this number, and Verify matches it to tell a guard refusal from any
    ''' other error. THROW requires a number of 50000 or more.
    ''' </summary>
    Public Const ErrorNumber As Integer = 50731
    Public Const ArabicMessage As String =
        "هذه نسخة للقراءة فقط حتى آخر مزامنة. التسجيل الجديد من شاشة العمل دون اتصال."
    ''' <summary>
    ''' ApplyOn, Remove and Verify find guard triggers by this prefix through LEFT(name, 15). Any
    ''' table trigger whose name starts with it is therefore treated as a guard trigger and may be
    ''' dropped.
    ''' </summary>
    Public Const TriggerPrefix As String = "SILA_REF_GUARD_"
    Public Const DdlTriggerName As String = "SILA_REF_DDL_GUARD"

    Private Sub New()
    End Sub

    Private Shared Function KeyCondition(ByVal keyHex As String) As String
        ' The trigger returns early, allowing the change, when the first 24 bytes of CONTEXT_INFO
        ' equal the key. keyHex is spliced in as a binary literal, so it must hold hex digits
        ' only.
        Return "IF SUBSTRING(CONTEXT_INFO(), 1, 24) = 0x" & keyHex & " RETURN;"
    End Function

    Friend Shared Function TriggerNameFor(ByVal tableName As String) As String
        Dim candidate As String = TriggerPrefix & tableName
        ' The prefix is 15 characters, so table names up to 105 characters are used unchanged. A
        ' 110-character name gives a 125-character candidate, which becomes its first 100
        ' characters, an underscore and 12 characters of the table name's hash, 113 in all. This
        ' stays under the 128-character identifier limit, and long names sharing a 100-character
        ' start still differ.
        If candidate.Length <= 120 Then
            Return candidate
        End If
        Return candidate.Substring(0, 100) & "_" & VelratoReferenceSql.Sha256Hex(tableName).Substring(0, 12)
    End Function

    ''' <summary>One trigger that refuses any change, unless the key is in the session context.</summary>
    Friend Shared Function DmlTriggerSql(ByVal schemaName As String, ByVal tableName As String, ByVal keyHex As String) As String
        ' The trigger fires after the statement, even when zero rows are affected. Without the key
        ' it rolls back any open transaction and throws, undoing the write and everything else in
        ' that transaction. The text must stay stable, because ApplyOn decides whether to recreate
        ' a trigger by comparing it with the stored definition.
        Return "CREATE TRIGGER " & VelratoReferenceSql.Q(schemaName, TriggerNameFor(tableName)) & " ON " & VelratoReferenceSql.Q(schemaName, tableName) & Chr(10) &
               "AFTER INSERT, UPDATE, DELETE AS" & Chr(10) &
               "BEGIN" & Chr(10) &
               "  SET NOCOUNT ON;" & Chr(10) &
               "  " & KeyCondition(keyHex) & Chr(10) &
               "  IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION;" & Chr(10) &
               "  THROW " & ErrorNumber.ToString(CultureInfo.InvariantCulture) & ", N'" & ArabicMessage & "', 1;" & Chr(10) &
               "END"
    End Function

    ''' <summary>One trigger on the DATABASE scope that refuses a schema change unless the key is present.</summary>
    Friend Shared Function DdlTriggerSql(ByVal keyHex As String) As String
        ' This trigger uses the same key check and refusal but fires for the listed schema events
        ' across the database, CREATE and DROP TRIGGER among them. Once it exists, later trigger
        ' changes in ApplyOn or Remove are themselves refused unless the session carries the key.
        Return "CREATE TRIGGER " & VelratoReferenceSql.Q(DdlTriggerName) & " ON DATABASE" & Chr(10) &
               "FOR CREATE_TABLE, ALTER_TABLE, DROP_TABLE, CREATE_VIEW, ALTER_VIEW, DROP_VIEW, CREATE_PROCEDURE, ALTER_PROCEDURE, DROP_PROCEDURE," & Chr(10) &
               "    CREATE_FUNCTION, ALTER_FUNCTION, DROP_FUNCTION, CREATE_TRIGGER, ALTER_TRIGGER, DROP_TRIGGER, CREATE_INDEX, ALTER_INDEX, DROP_INDEX," & Chr(10) &
               "    CREATE_SCHEMA, ALTER_SCHEMA, DROP_SCHEMA, CREATE_TYPE, DROP_TYPE, CREATE_SYNONYM, DROP_SYNONYM, RENAME AS" & Chr(10) &
               "BEGIN" & Chr(10) &
               "  SET NOCOUNT ON;" & Chr(10) &
               "  " & KeyCondition(keyHex) & Chr(10) &
               "  IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION;" & Chr(10) &
               "  THROW " & ErrorNumber.ToString(CultureInfo.InvariantCulture) & ", N'" & ArabicMessage & "', 1;" & Chr(10) &
               "END"
    End Function

    Private Shared Function Norm(ByVal text As String) As String
        If text Is Nothing Then
            Return String.Empty
        End If
        ' Stored definitions can come back with CRLF line ends and surrounding whitespace, while
        ' the generated text uses LF only. Normalising both sides lets an ordinal comparison
        ' detect only real changes. Null becomes empty.
        Return text.Replace(Chr(13) & Chr(10), Chr(10)).Trim()
    End Function

    Public Shared Function Apply(ByVal targetConnectionString As String, ByVal policy As VelratoReferencePolicy,
                                 ByVal token As CancellationToken) As VelratoReferenceGuardResult
        Dim r As New VelratoReferenceGuardResult()
        Try
            ' The session is disposed even on error. An OperationCanceledException raised through
            ' the token lands in the first Catch.
            Using db As VelratoReferenceDb = VelratoReferenceCatalog.OpenEngineSession(targetConnectionString, "SilaReferenceCopy", token, 300)
                ApplyOn(db, policy, r)
            End Using
        Catch ex As OperationCanceledException
            r.Status = VelratoReferenceStatus.Cancelled
        Catch ex As Exception
            r.Status = VelratoReferenceStatus.Failed
            r.Message = VelratoReferenceSql.FirstLine(ex.Message)
        End Try
        Return r
    End Function

    Friend Shared Sub ApplyOn(ByVal db As VelratoReferenceDb, ByVal policy As VelratoReferencePolicy,
                              ByVal r As VelratoReferenceGuardResult)
        ' No key means the database was never set up as a reference copy, so nothing is created
        ' and the result reports NotAReference.
        Dim keyHex As String = VelratoReferenceCatalog.ReadGuardKey(db)
        If String.IsNullOrEmpty(keyHex) Then
            r.Status = VelratoReferenceStatus.NotAReference
            r.Message = "The database has no reference bookkeeping (no guard key)."
            Return
        End If
        ' One batch returns three result sets. The first holds user tables outside the two
        ' sila_ref schemas. The second holds existing prefixed table triggers in any schema, with
        ' their definitions and parent tables. The third holds the DDL trigger's definition, if
        ' that trigger exists.
        Dim ds As DataSet = db.FillSet(
            "SELECT s.name AS sch, t.name AS tbl " &
            "FROM sys.tables t JOIN sys.schemas s ON s.schema_id = t.schema_id " &
            "WHERE t.is_ms_shipped = 0 AND s.name NOT IN (N'sila_ref', N'sila_ref_stg'); " &
            "SELECT s.name AS sch, tr.name AS trg, OBJECT_DEFINITION(tr.object_id) AS def, t.name AS tbl " &
            "FROM sys.triggers tr JOIN sys.tables t ON t.object_id = tr.parent_id JOIN sys.schemas s ON s.schema_id = t.schema_id " &
            "WHERE tr.parent_class = 1 AND LEFT(tr.name, " & TriggerPrefix.Length.ToString(CultureInfo.InvariantCulture) & ") = N'" & TriggerPrefix & "'; " &
            "SELECT OBJECT_DEFINITION(tr.object_id) AS def FROM sys.triggers tr WHERE tr.parent_class = 0 AND tr.name = N'SILA_REF_DDL_GUARD';", 0, Nothing)

        ' current and owner are keyed "schema|trigger" without regard to case, matching how a
        ' trigger name resolves within a schema.
        Dim current As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim owner As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In ds.Tables(1).Rows
            Dim key As String = Convert.ToString(row("sch"), CultureInfo.InvariantCulture) & "|" & Convert.ToString(row("trg"), CultureInfo.InvariantCulture)
            current(key) = Norm(Convert.ToString(row("def"), CultureInfo.InvariantCulture))
            owner(key) = Convert.ToString(row("tbl"), CultureInfo.InvariantCulture)
        Next

        Dim desired As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In ds.Tables(0).Rows
            Dim sch As String = Convert.ToString(row("sch"), CultureInfo.InvariantCulture)
            Dim tbl As String = Convert.ToString(row("tbl"), CultureInfo.InvariantCulture)
            ' A non-null allow reason leaves the table unguarded. Its key never enters desired, so
            ' an earlier guard trigger on it is dropped by the removal pass below.
            If policy.GuardAllowReason(sch, tbl) IsNot Nothing Then
                r.TablesAllowListed += 1
                Continue For
            End If
            r.TablesGuarded += 1
            Dim definition As String = DmlTriggerSql(sch, tbl, keyHex)
            Dim key2 As String = sch & "|" & TriggerNameFor(tbl)
            desired.Add(key2)
            Dim existing As String = Nothing
            If current.TryGetValue(key2, existing) Then
                ' A trigger is kept only if its text matches the generated one, which embeds the
                ' current key, and it sits on exactly this table. A changed key, or a same-named
                ' trigger on a table whose name differs, leads to drop and recreate.
                If String.Equals(existing, Norm(definition), StringComparison.Ordinal) AndAlso
                   String.Equals(owner(key2), tbl, StringComparison.Ordinal) Then
                    Continue For
                End If
                ' The trigger is dropped and created again rather than altered, and counts as
                ' replaced.
                db.NonQuery("DROP TRIGGER " & VelratoReferenceSql.Q(sch, TriggerNameFor(tbl)))
                r.TriggersReplaced += 1
            Else
                r.TriggersCreated += 1
            End If
            db.NonQuery(definition)
        Next

        ' This removal pass drops any prefixed trigger not produced above, for example one on an
        ' allow-listed table, on a table in the excluded schemas, or one whose name no longer
        ' matches its table's.
        For Each pair As KeyValuePair(Of String, String) In current
            If Not desired.Contains(pair.Key) Then
                Dim parts() As String = pair.Key.Split("|"c)
                db.NonQuery("DROP TRIGGER " & VelratoReferenceSql.Q(parts(0), parts(1)))
                r.TriggersRemoved += 1
            End If
        Next

        ' The DDL trigger is handled last, so on a first run the table triggers are created before
        ' it exists.
        Dim ddlDefinition As String = DdlTriggerSql(keyHex)
        Dim current2 As String = Nothing
        If ds.Tables(2).Rows.Count > 0 Then
            current2 = Norm(Convert.ToString(ds.Tables(2).Rows(0)("def"), CultureInfo.InvariantCulture))
        End If
        ' If it is missing it is created, and if its text differs (for example after a key change)
        ' it is dropped and recreated. An identical trigger is left untouched.
        If current2 Is Nothing Then
            db.NonQuery(ddlDefinition)
            r.TriggersCreated += 1
        ElseIf Not String.Equals(current2, Norm(ddlDefinition), StringComparison.Ordinal) Then
            db.NonQuery("DROP TRIGGER " & VelratoReferenceSql.Q(DdlTriggerName) & " ON DATABASE")
            db.NonQuery(ddlDefinition)
            r.TriggersReplaced += 1
        End If
        r.DdlTriggerPresent = True
        ' This note, added on every successful run, records the limits the triggers cannot
        ' enforce.
        r.Notes.Add("Cannot stop: sysadmin/db_owner disabling triggers or reading the key, TRUNCATE TABLE, bulk insert without FIRE_TRIGGERS, ALTER DATABASE / RESTORE.")
    End Sub

    Public Shared Function Remove(ByVal targetConnectionString As String, ByVal token As CancellationToken) As VelratoReferenceGuardResult
        Dim r As New VelratoReferenceGuardResult()
        Try
            Using db As VelratoReferenceDb = VelratoReferenceCatalog.OpenEngineSession(targetConnectionString, "SilaReferenceCopy", token, 300)
                ' Remove ignores policy and key and drops every prefixed table trigger in any
                ' schema, then the DDL trigger.
                Dim triggers As DataTable = db.FillTable(
                    "SELECT s.name AS sch, tr.name AS trg " &
                    "FROM sys.triggers tr JOIN sys.tables t ON t.object_id = tr.parent_id JOIN sys.schemas s ON s.schema_id = t.schema_id " &
                    "WHERE tr.parent_class = 1 AND LEFT(tr.name, " & TriggerPrefix.Length.ToString(CultureInfo.InvariantCulture) & ") = N'" & TriggerPrefix & "'")
                For Each row As DataRow In triggers.Rows
                    db.NonQuery("DROP TRIGGER " & VelratoReferenceSql.Q(Convert.ToString(row("sch"), CultureInfo.InvariantCulture),
                                                                     Convert.ToString(row("trg"), CultureInfo.InvariantCulture)))
                    r.TriggersRemoved += 1
                Next
                ' The DDL trigger is dropped last, so the table-trigger drops above still pass
                ' through it. IF EXISTS lets Remove succeed on a database that lacks it.
                db.NonQuery("IF EXISTS (SELECT 1 FROM sys.triggers WHERE parent_class = 0 AND name = N'SILA_REF_DDL_GUARD') " &
                            "DROP TRIGGER " & VelratoReferenceSql.Q(DdlTriggerName) & " ON DATABASE")
            End Using
        Catch ex As OperationCanceledException
            r.Status = VelratoReferenceStatus.Cancelled
        Catch ex As Exception
            r.Status = VelratoReferenceStatus.Failed
            r.Message = VelratoReferenceSql.FirstLine(ex.Message)
        End Try
        Return r
    End Function

    ''' <summary>
    ''' Proves the guard by trying writes. Every probe is rolled back and no row can be left behind. A probe on a guarded
    ''' table must be refused with the fixed error number, otherwise it is reported as a failure.
    ''' </summary>
    Public Shared Function Verify(ByVal targetConnectionString As String, ByVal policy As VelratoReferencePolicy,
                                  ByVal token As CancellationToken) As VelratoReferenceGuardVerifyResult
        Dim r As New VelratoReferenceGuardVerifyResult()
        Try
            ' The probes expect refusals, so this session must not carry the key in its context.
            ' Otherwise guarded tables would accept the writes and be reported as failures.
            Using db As VelratoReferenceDb = VelratoReferenceDb.Open(targetConnectionString, "SilaReferenceVerify", token, 300, Nothing, False)
                ' The batch returns four result sets: candidate tables, their assignable columns
                ' in column order, prefixed table triggers with their disabled flag and DML event
                ' count, and the count and disabled flag of the DDL trigger. COUNT guarantees the
                ' last set has exactly one row.
                Dim ds As DataSet = db.FillSet(
                    "SELECT s.name AS sch, t.name AS tbl, t.object_id AS oid " &
                    "FROM sys.tables t JOIN sys.schemas s ON s.schema_id = t.schema_id " &
                    "WHERE t.is_ms_shipped = 0 AND s.name NOT IN (N'sila_ref', N'sila_ref_stg'); " &
                    "SELECT c.object_id AS oid, c.name AS col, c.is_identity AS ident " &
                    "FROM sys.columns c WHERE c.is_computed = 0 AND c.system_type_id <> 189 " &
                    "AND c.object_id IN (SELECT object_id FROM sys.tables WHERE is_ms_shipped = 0) " &
                    "ORDER BY c.object_id, c.column_id; " &
                    "SELECT s.name AS sch, t.name AS tbl, tr.is_disabled AS dis, " &
                    "(SELECT COUNT(*) FROM sys.trigger_events te WHERE te.object_id = tr.object_id " &
                    "AND te.type_desc IN ('INSERT','UPDATE','DELETE')) AS ev, tr.is_instead_of_trigger AS inst " &
                    "FROM sys.triggers tr JOIN sys.tables t ON t.object_id = tr.parent_id JOIN sys.schemas s ON s.schema_id = t.schema_id " &
                    "WHERE tr.parent_class = 1 AND LEFT(tr.name, " & TriggerPrefix.Length.ToString(CultureInfo.InvariantCulture) & ") = N'" & TriggerPrefix & "'; " &
                    "SELECT COUNT(*) AS n, ISNULL(MAX(CAST(tr.is_disabled AS int)), 0) AS dis FROM sys.triggers tr WHERE tr.parent_class = 0 AND tr.name = N'" & DdlTriggerName & "';", 0, Nothing)

                ' For a table (Id identity, Name, Code), colOf gets Id and plainOf gets Name. A
                ' table holding only an identity column appears in colOf but not in plainOf.
                Dim colOf As New Dictionary(Of Integer, String)() ' first writable column
                Dim plainOf As New Dictionary(Of Integer, String)() ' first writable non-identity column
                For Each row As DataRow In ds.Tables(1).Rows
                    Dim oid As Integer = Convert.ToInt32(row("oid"), CultureInfo.InvariantCulture)
                    Dim col As String = Convert.ToString(row("col"), CultureInfo.InvariantCulture)
                    If Not colOf.ContainsKey(oid) Then colOf(oid) = col
                    If Not plainOf.ContainsKey(oid) AndAlso Not Convert.ToBoolean(row("ident"), CultureInfo.InvariantCulture) Then
                        plainOf(oid) = col
                    End If
                Next

                ' Keys take the form "schema.table". If a table carries more than one prefixed
                ' trigger, the last row read wins.
                Dim trigOf As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
                For Each row As DataRow In ds.Tables(2).Rows
                    trigOf(Convert.ToString(row("sch"), CultureInfo.InvariantCulture) & "." & Convert.ToString(row("tbl"), CultureInfo.InvariantCulture)) = row
                Next

                ' Verify the guard over whatever tables the target really holds.
                For Each tr As DataRow In ds.Tables(0).Rows
                    token.ThrowIfCancellationRequested()
                    Dim sch As String = Convert.ToString(tr("sch"), CultureInfo.InvariantCulture)
                    Dim tbl As String = Convert.ToString(tr("tbl"), CultureInfo.InvariantCulture)
                    Dim oid As Integer = Convert.ToInt32(tr("oid"), CultureInfo.InvariantCulture)
                    Dim fullName As String = sch & "." & tbl
                    Dim allowed As Boolean = policy.GuardAllowReason(sch, tbl) IsNot Nothing
                    Dim qt As String = VelratoReferenceSql.Q(sch, tbl)

                    ' Tables with no assignable column are skipped entirely and appear in no
                    ' count.
                    If colOf.ContainsKey(oid) Then
                        Dim plainCol As String = Nothing
                        Dim hasPlain As Boolean = plainOf.TryGetValue(oid, plainCol)
                        Dim trig As DataRow = Nothing
                        trigOf.TryGetValue(fullName, trig)

                        If allowed Then
                            r.AllowListedTables += 1
                            If trig IsNot Nothing Then
                                r.Failures.Add("allow-listed table has a guard trigger: " & fullName)
                            End If
                            ' An allow-listed table must accept every write.
                            Dim accepted As Boolean = True
                            ' Every probe must run without error (code 0), and each refusal adds
                            ' its own failure line.
                            For Each probe As String In Probes(qt, plainCol, hasPlain)
                                Dim code As Integer = RunProbe(db, probe)
                                If code <> 0 Then
                                    accepted = False
                                    r.Failures.Add("allow-listed table refused a probe (error " & code.ToString(CultureInfo.InvariantCulture) & "): " & fullName)
                                End If
                            Next
                            If accepted Then
                                r.AllowListedAccepted += 1
                            End If
                        Else
                            r.GuardedTables += 1
                            ' Without a trigger no probes run, since they would only repeat this
                            ' failure.
                            If trig Is Nothing Then
                                r.Failures.Add("no guard trigger: " & fullName)
                            Else
                                If Convert.ToBoolean(trig("dis"), CultureInfo.InvariantCulture) Then
                                    r.Failures.Add("guard trigger disabled: " & fullName)
                                End If
                                ' ev counts the INSERT, UPDATE and DELETE events, so 3 means all
                                ' three are covered.
                                If Convert.ToInt32(trig("ev"), CultureInfo.InvariantCulture) <> 3 Then
                                    r.Failures.Add("guard trigger does not cover insert+update+delete: " & fullName)
                                End If
                                ' Without a non-identity column only the DELETE probe runs, and
                                ' the table is counted here.
                                If Not hasPlain Then r.InsertProbesSkipped += 1
                                For Each probe As String In Probes(qt, plainCol, hasPlain)
                                    Dim code As Integer = RunProbe(db, probe)
                                    ' Any other code, including 0 for an accepted write, is a
                                    ' failure.
                                    If code = ErrorNumber Then
                                        r.WritesRefused += 1
                                    Else
                                        r.Failures.Add("write probe not refused with the fixed error (got " & code.ToString(CultureInfo.InvariantCulture) & "): " & fullName)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next

                ' Verify the DDL guard: a schema change must be refused (rolled back, nothing is changed).
                Dim ddlRow As DataRow = ds.Tables(3).Rows(0)
                ' n is the number of triggers with the DDL name, and dis is 0 when none exists
                ' because of the ISNULL.
                If Convert.ToInt32(ddlRow("n"), CultureInfo.InvariantCulture) <> 1 OrElse
                   Convert.ToInt32(ddlRow("dis"), CultureInfo.InvariantCulture) <> 0 Then
                    r.Failures.Add("DDL guard trigger missing or disabled")
                End If
                ' A working DDL guard refuses this statement with ErrorNumber, and any other code
                ' counts as not refused.
                Dim ddlCode As Integer = RunProbe(db, "CREATE TABLE [dbo].[SILA_REF_DDL_PROBE](a int)")
                r.DdlRefused = (ddlCode = ErrorNumber)
                If Not r.DdlRefused Then
                    r.Failures.Add("schema change not refused with the fixed error (got " & ddlCode.ToString(CultureInfo.InvariantCulture) & ")")
                    ' Remove the probe table only when it was actually created.
                    RunProbe(db, "IF OBJECT_ID(N'dbo.SILA_REF_DDL_PROBE') IS NOT NULL DROP TABLE [dbo].[SILA_REF_DDL_PROBE]")
                End If
            End Using
            ' Passed is set only when the whole check has finished. On an exception it is not
            ' assigned here.
            r.Passed = (r.Failures.Count = 0)
        Catch ex As OperationCanceledException
            r.Status = VelratoReferenceStatus.Cancelled
        Catch ex As Exception
            r.Status = VelratoReferenceStatus.Failed
            r.Message = VelratoReferenceSql.FirstLine(ex.Message)
        End Try
        Return r
    End Function

    ''' <summary>The write statements that must be refused on a guarded ordinary table.</summary>
    Private Shared Function Probes(ByVal quotedTable As String, ByVal plainColumn As String, ByVal hasPlainColumn As Boolean) As List(Of String)
        Dim statements As New List(Of String)()
        ' WHERE 1 = 0 touches no rows, but a statement-level AFTER trigger still fires. A refusal
        ' therefore proves the trigger is live without changing data.
        statements.Add("DELETE FROM " & quotedTable & " WHERE 1 = 0")
        If hasPlainColumn Then
            Dim col As String = VelratoReferenceSql.Q(plainColumn)
            ' Self-assignment and self-insert from an empty selection need a column that can be
            ' written. Identity columns are excluded, since explicit identity values are rejected
            ' without IDENTITY_INSERT.
            statements.Add("UPDATE " & quotedTable & " SET " & col & " = " & col & " WHERE 1 = 0")
            statements.Add("INSERT INTO " & quotedTable & " (" & col & ") SELECT " & col & " FROM " & quotedTable & " WHERE 1 = 0")
        End If
        Return statements
    End Function

    Private Shared Function RunProbe(ByVal db As VelratoReferenceDb, ByVal statement As String) As Integer
        Try
            ' The probe runs in its own transaction. Any leftover transaction is rolled back first
            ' and the probe's own transaction is rolled back afterwards, so even an accepted write
            ' leaves nothing behind. Success returns 0.
            db.NonQuery("IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION; BEGIN TRANSACTION; " & statement & "; IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION;")
            Return 0
        Catch ex As SqlException
            ' After a refusal the connection may still hold an open transaction, and this second
            ' rollback clears it. Its own failure is ignored so the probe's error number is what
            ' gets returned. Exceptions other than SqlException propagate to Verify.
            Try
                db.NonQuery("IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION;")
            Catch
            End Try
            Return ex.Number
        End Try
    End Function

End Class
