' Refreshes a reference copy database on the target server from a source SQL Server database.
' Refresh creates one RefreshRun, and its Execute runs the steps in a fixed order: EnsureReference
' checks or initializes the target's bookkeeping, OpenTarget takes a session app lock, LoadState
' reads the catalog row and the stored table plans, OpenSource connects to the source, and then
' the refresh itself runs. Table plans are built per table, stored in sila_ref.TableState under a
' hash of the plan, and fingerprinted against the source in a single batch. Stage tables in
' sila_ref_stg are checked or reset locally, swapped in by Commit, and any left over are dropped.
' Every exception is turned into a status on the shared result object, and Finish always records
' statistics and disposes both connections.
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Threading

Partial Public NotInheritable Class SilaReferenceCopyEngine

    ''' <summary>
    ''' The constructor is private, so the shared Refresh function is the only way to run a refresh.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Base type names whose columns are left out of the fingerprint groups in PlanOne; lookups use
    ''' the default case-sensitive comparer, so BaseType must match these lower-case spellings.
    ''' </summary>
    Private Shared ReadOnly NonChecksumTypes As New HashSet(Of String)(
        New String() {"text", "ntext", "image", "xml", "geography", "geometry", "hierarchyid", "sql_variant", "timestamp"})

    ''' <summary>
    ''' A null options argument is replaced by defaults. Execute catches every exception itself, so
    ''' this function always returns the run's result, with Status and Message describing how the
    ''' run ended.
    ''' </summary>
    Public Shared Function Refresh(sourceConnectionString As String, targetConnectionString As String,
                                   options As SilaReferenceOptions) As VelratoReferenceRefreshResult
        Dim o As SilaReferenceOptions = If(options, New SilaReferenceOptions())
        Dim r As New RefreshRun(sourceConnectionString, targetConnectionString, o)
        r.Execute()
        Return r.Res
    End Function

#Region "A refresh run"

    Partial Private NotInheritable Class RefreshRun
        Private ReadOnly _srcCs As String
        Private ReadOnly _tgtCs As String
        Private ReadOnly _opt As SilaReferenceOptions
        ''' <summary>
        ''' Taken from the options when one is given, otherwise loaded at the start of Execute;
        ''' every planning and guard decision reads it.
        ''' </summary>
        Private _policy As VelratoReferencePolicy
        ''' <summary>
        ''' Filled in step by step during the run and handed back by Refresh, including on failure.
        ''' </summary>
        Public ReadOnly Res As New VelratoReferenceRefreshResult()

        ''' <summary>
        ''' Opened by OpenSource and OpenTarget. Either one stays Nothing when an earlier step
        ''' throws, which is why Finish and the connection-lost checks test for Nothing.
        ''' </summary>
        Private _src As VelratoReferenceDb
        Private _tgt As VelratoReferenceDb
        ''' <summary>
        ''' Loaded from the stored table state in LoadState, then replaced by BuildAndStorePlan with
        ''' the rows it has just written.
        ''' </summary>
        Private _plans As New List(Of RefTablePlan)()
        Private _snapshot As Boolean
        ''' <summary>
        ''' Read in OpenTarget. It must be set before PlanOne runs, because every stage column
        ''' definition is built with it.
        ''' </summary>
        Private _targetCollation As String = String.Empty
        ''' <summary>
        ''' Written to the catalog by BuildAndStorePlan as the source this plan was built against.
        ''' </summary>
        Private _sourceDb As String = String.Empty
        Private _sourceServer As String = String.Empty
        ''' <summary>
        ''' In-memory copy of catalog row Id 1. When that row is missing, it keeps its empty and
        ''' false defaults.
        ''' </summary>
        Private _info As New InfoRow()
        ''' <summary>
        ''' Started first thing in Execute; Finish reads its elapsed time, and Progress uses it for
        ''' the remaining-time estimate.
        ''' </summary>
        Private _sw As Stopwatch
        Private _started As DateTime
        ''' <summary>
        ''' Row counters shared with StageProgress and Progress; _rowsTotal against _rowsDone gives
        ''' the time estimate.
        ''' </summary>
        Private _rowsTotal As Long
        Private _rowsDone As Long
        Private _tablesDone As Integer

        Public Sub New(sourceCs As String, targetCs As String, opt As SilaReferenceOptions)
            _srcCs = sourceCs
            _tgtCs = targetCs
            _opt = opt
        End Sub

        ''' <summary>
        ''' The order is required: the target is classified and initialized before the engine
        ''' session opens and takes the lock, and the stored state is read before the source is
        ''' contacted. No exception escapes this method; each one is mapped to a status.
        ''' </summary>
        Public Sub Execute()
            _sw = Stopwatch.StartNew()
            _started = DateTime.UtcNow
            Try
                _policy = If(_opt.Policy, VelratoReferencePolicy.Load())

                ' make sure the target is a reference copy, then open and lock it
                EnsureReference()
                ' The lock is owned by the _tgt session, so it is held for as long as that session
                ' stays open.
                OpenTarget()

                ' load the bookkeeping so a resume is cheap
                LoadState()

                ' open the source
                OpenSource()

                ' the whole refresh
                Run()

                ' A run that finishes without any step setting a status ends with an empty
                ' message.
                If Res.Status = VelratoReferenceStatus.Unset Then Res.Message = String.Empty
            Catch stx As VelratoReferenceStopException
                ' Stop exceptions carry the status and message chosen by the step that refused to
                ' continue.
                Res.Status = stx.Status : Res.Message = stx.Message
            Catch oce As OperationCanceledException
                Res.Status = VelratoReferenceStatus.Cancelled
            Catch ex As Exception
                ' Cancellation is checked first, so an error raised after cancellation was
                ' requested is reported as Cancelled rather than Failed.
                If _opt.Token.IsCancellationRequested Then
                    Res.Status = VelratoReferenceStatus.Cancelled
                ElseIf VelratoReferenceSql.IsConnectionLost(ex, _src) OrElse
                       VelratoReferenceSql.IsConnectionLost(ex, _tgt) Then
                    Res.Status = VelratoReferenceStatus.ConnectionLost
                    Res.Message = VelratoReferenceSql.FirstLine(ex.Message)
                Else
                    Res.Status = VelratoReferenceStatus.Failed
                    Res.Message = VelratoReferenceSql.FirstLine(ex.Message)
                End If
            Finally
                ' Runs on every path, including refusals thrown before any connection was opened.
                Finish()
            End Try
        End Sub

        ''' <summary>
        ''' Each of the three parts has its own Try with an empty Catch, so a failure while
        ''' recording cannot stop disposal and Finish never throws out of Execute's Finally.
        ''' </summary>
        Private Sub Finish()
            Try
                If _src IsNot Nothing Then
                    Res.SourceRoundTrips = _src.RoundTrips
                    Res.BytesReceived = _src.BytesReceived()
                End If
                Res.Seconds = _sw.Elapsed.TotalSeconds
                ' Bytes are converted to mebibytes and divided by elapsed seconds, so 52,428,800
                ' bytes in 10 seconds gives 50 / 10 = 5. The guard avoids dividing by zero.
                If Res.Seconds > 0 Then Res.MegabytesPerSecond = Res.BytesReceived / (1024.0 * 1024.0) / Res.Seconds

                ' the failure is recorded only for an attempt that actually ran,
                ' not for a refusal to start
                If Res.Status <> VelratoReferenceStatus.Unset AndAlso
                   Res.Status <> VelratoReferenceStatus.AlreadyRunning AndAlso
                   Res.Status <> VelratoReferenceStatus.NotAReference AndAlso _tgt IsNot Nothing Then
                    ' Only runs that ended with a status other than Unset, AlreadyRunning or
                    ' NotAReference, and that reached OpenTarget, write their outcome to the
                    ' catalog.
                    RecordError()
                End If
            Catch
            End Try
            Try
                If _src IsNot Nothing Then _src.Dispose()
            Catch
            End Try
            Try
                If _tgt IsNot Nothing Then _tgt.Dispose()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Opens its own session with a 30-second timeout instead of reusing _tgt, so the write
        ''' does not depend on the state of the run's session. Any error is swallowed.
        ''' </summary>
        Private Sub RecordError()
            Try

                ' For example, status Failed with message "timeout" gives "Failed: timeout"; an
                ' empty message leaves just the status name.
                Dim message As String = Res.Status.ToString() & If(Res.Message.Length > 0, ": " & Res.Message, String.Empty)
                Using db As VelratoReferenceDb = VelratoReferenceCatalog.OpenEngineSession(_tgtCs, _opt.ApplicationName, Nothing, 30)
                    ' TablesFailed takes the number of entries that Fail added to Res.Failures
                    ' during this run.
                    db.NonQuery("UPDATE sila_ref.Catalog SET LastError = @e, LastRefreshStartedUtc = @s, TablesFailed = @f WHERE Id = 1", 0, New SqlClient.SqlParameter() {
                                 New SqlClient.SqlParameter("@e", SqlDbType.NVarChar, -1) With {.Value = message},
                                 New SqlClient.SqlParameter("@s", SqlDbType.DateTime2) With {.Value = _started},
                                 New SqlClient.SqlParameter("@f", SqlDbType.Int) With {.Value = Res.Failures.Count}})
                End Using
            Catch

            End Try
        End Sub

#Region "Steps 1 to 4 classify the target"

        ''' <summary>
        ''' Uses a short-lived connection of its own. Three outcomes are possible: a meta table with
        ''' the exact marker means an existing reference copy; a meta table without it, or a
        ''' database holding user objects, is refused as NotAReference; an empty database has its
        ''' bookkeeping initialized afterwards.
        ''' </summary>
        Private Sub EnsureReference()
            Dim referenced As Boolean = False
            Dim dbName As String = String.Empty
            Try
                Using t As VelratoReferenceDb = VelratoReferenceDb.Open(_tgtCs, _opt.ApplicationName, _opt.Token,
                               _opt.CommandTimeoutSeconds, Nothing, False)
                    dbName = Convert.ToString(t.Scalar("SELECT DB_NAME()"), CultureInfo.InvariantCulture)
                    If t.Scalar("SELECT OBJECT_ID(N'sila_ref.Meta')") IsNot Nothing Then
                        ' The marker must match exactly, because the comparison is ordinal and
                        ' case-sensitive.
                        referenced = String.Equals(
                            Convert.ToString(t.Scalar("SELECT V FROM sila_ref.Meta WHERE K = N'Marker'"),
                                             CultureInfo.InvariantCulture),
                            "SILA-REFERENCE-COPY-V1", StringComparison.Ordinal)
                        If Not referenced Then
                            Throw New VelratoReferenceStopException(VelratoReferenceStatus.NotAReference,
                                "The target has bookkeeping without the reference marker.")
                        End If
                    Else
                        ' Counts objects that did not ship with SQL Server; any such object means
                        ' the database is already in use for something else.
                        Dim any As Integer = Convert.ToInt32(
                            t.Scalar("SELECT COUNT(*) FROM sys.objects WHERE is_ms_shipped = 0"),
                            CultureInfo.InvariantCulture)
                        If any > 0 Then Throw New VelratoReferenceStopException(VelratoReferenceStatus.NotAReference,
                           "The target database is not empty and is not a reference copy: refused.")
                    End If
                End Using
            Catch stx As VelratoReferenceStopException
                ' Stop and cancellation exceptions are rethrown unchanged so their status
                ' survives. Any other error, such as a failed login or a missing database, becomes
                ' TargetUnreachable.
                Throw
            Catch ocex As OperationCanceledException
                Throw
            Catch ex As Exception
                Throw New VelratoReferenceStopException(VelratoReferenceStatus.TargetUnreachable,
                                                     VelratoReferenceSql.FirstLine(ex.Message))
            End Try

            ' Only a target found empty reaches this point unreferenced; Initialize creates the
            ' bookkeeping under the name read from DB_NAME().
            If Not referenced Then
                Dim r As VelratoReferenceOperationResult = VelratoReferenceCatalog.Initialize(_tgtCs, dbName)
                If Not r.Success Then
                    Throw New VelratoReferenceStopException(r.Status, r.Message)
                End If
            End If
        End Sub

        Private Sub OpenTarget()
            Try
                _tgt = VelratoReferenceCatalog.OpenEngineSession(_tgtCs, _opt.ApplicationName, _opt.Token,
                               _opt.CommandTimeoutSeconds)
            Catch ocex As OperationCanceledException
                Throw
            Catch ex As Exception
                Throw New VelratoReferenceStopException(VelratoReferenceStatus.TargetUnreachable,
                                                     VelratoReferenceSql.FirstLine(ex.Message))
            End Try
            ' sp_getapplock with a zero timeout returns at once: 0 or 1 when the lock is granted,
            ' a negative code when it is not. Because the lock is owned by the session, a second
            ' concurrent run on the same target gets a negative code.
            Dim gate As Integer = Convert.ToInt32(
                _tgt.Scalar("DECLARE @r int; EXEC @r = sys.sp_getapplock " &
                            "@Resource = N'SilaReferenceRefresh', " &
                            "@LockMode = N'Exclusive', @LockOwner = N'Session', @LockTimeout = 0; SELECT @r;"),
                CultureInfo.InvariantCulture)
            ' Every negative code, including error codes as well as a timeout, is reported as
            ' AlreadyRunning.
            If gate < 0 Then
                Throw New VelratoReferenceStopException(VelratoReferenceStatus.AlreadyRunning,
                   "Another refresh of this reference copy is running.")
            End If
            ' the target's collation, used for the stage tables
            _targetCollation = Convert.ToString(
                _tgt.Scalar("SELECT CAST(DATABASEPROPERTYEX(DB_NAME(), 'Collation') AS nvarchar(128))"),
                CultureInfo.InvariantCulture)

        End Sub

        ''' <summary>
        ''' Any connection error becomes SourceUnreachable, while cancellation passes through to
        ''' Execute.
        ''' </summary>
        Private Sub OpenSource()
            Try
                _src = VelratoReferenceDb.Open(_srcCs, _opt.ApplicationName, _opt.Token, _opt.CommandTimeoutSeconds,
                                            _opt.SourceObserver, True)
            Catch ocex As OperationCanceledException
                Throw
            Catch ex As Exception
                Throw New VelratoReferenceStopException(VelratoReferenceStatus.SourceUnreachable,
                                                     VelratoReferenceSql.FirstLine(ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' A single round trip returns two result sets: the catalog row and every table-state row,
        ''' ordered by ordinal and then by name.
        ''' </summary>
        Private Sub LoadState()
            Dim ds As DataSet = _tgt.FillSet(
                   "SELECT SourceServer, SourceDatabase, QuickSignature, PolicyHash, " &
                   "AttachmentsEnabled, IsUsable, LastVerifiedUtc, SchemaFingerprint " &
                   "FROM sila_ref.Catalog WHERE Id = 1; " &
                   "SELECT SchemaName, TableName, Ordinal, Included, SkipReason, PlanHash, StageDdl, " &
                   "CopyColumns, FpGroups, MaxExpr, OrderBy, InsertColumns, InsertSelect, " &
                   "HasIdentity, IsLate, ExcludedInfo, LiveFp, LiveStampUtc, StagedFp, " &
                   "StagedStampUtc, RowsCopied " &
                   "FROM sila_ref.TableState ORDER BY Ordinal, SchemaName, TableName;", 0, Nothing)

            If ds.Tables(0).Rows.Count > 0 Then
                Dim r As DataRow = ds.Tables(0).Rows(0)
                _info.SourceServer = Str(r, "SourceServer")
                _info.SourceDatabase = Str(r, "SourceDatabase")
                _info.QuickSignature = Str(r, "QuickSignature")
                _info.PolicyHash = Str(r, "PolicyHash")
                ' A NULL flag is read as false, so a catalog row that was never completed leaves
                ' the copy unusable.
                _info.AttachmentsEnabled = (Not r.IsNull("AttachmentsEnabled")) AndAlso
                                           Convert.ToBoolean(r("AttachmentsEnabled"), CultureInfo.InvariantCulture)
                _info.IsUsable = (Not r.IsNull("IsUsable")) AndAlso
                                 Convert.ToBoolean(r("IsUsable"), CultureInfo.InvariantCulture)
                _info.LastVerifiedUtc = Dt(r, "LastVerifiedUtc")
                _info.SchemaFingerprint = Str(r, "SchemaFingerprint")
            End If
            _plans = ReadPlans(ds.Tables(1))

            ' A copy whose catalog does not say it is usable, including one with no catalog row,
            ' is counted as a first copy.
            Res.FirstCopy = Not _info.IsUsable

        End Sub

        ''' <summary>
        ''' Turns NULL into an empty string, so callers test Length rather than Nothing.
        ''' </summary>
        Private Shared Function Str(r As DataRow, c As String) As String
            Return If(r.IsNull(c), String.Empty, Convert.ToString(r(c), CultureInfo.InvariantCulture))
        End Function
        ''' <summary>
        ''' Turns NULL into Nothing and marks every stored value as UTC, since the database value
        ''' carries no kind.
        ''' </summary>
        Private Shared Function Dt(r As DataRow, c As String) As DateTime?
            Return If(r.IsNull(c), CType(Nothing, DateTime?),
               DateTime.SpecifyKind(Convert.ToDateTime(r(c), CultureInfo.InvariantCulture), DateTimeKind.Utc))
        End Function

        ''' <summary>
        ''' Builds one plan per row, in the row order given. Ordinal, Included, HasIdentity, IsLate
        ''' and RowsCopied are converted directly, so those columns must not be NULL.
        ''' </summary>
        Private Shared Function ReadPlans(t As DataTable) As List(Of RefTablePlan)
            Dim list As New List(Of RefTablePlan)()
            For Each row As DataRow In t.Rows
                Dim p As New RefTablePlan()
                p.Schema = Str(row, "SchemaName") : p.Name = Str(row, "TableName")
                p.Ordinal = Convert.ToInt32(row("Ordinal"), CultureInfo.InvariantCulture)
                p.Included = Convert.ToBoolean(row("Included"), CultureInfo.InvariantCulture)
                p.SkipReason = Str(row, "SkipReason")
                p.PlanHash = Str(row, "PlanHash") : p.StageDdl = Str(row, "StageDdl")
                p.CopyColumns = Str(row, "CopyColumns")
                Dim fp As String = Str(row, "FpGroups")
                If fp.Length > 0 Then
                    ' FpGroups is stored as a JSON array of strings, each a comma-separated column
                    ' list; ToString on a string token gives the text without quotes.
                    For Each g As JToken In JArray.Parse(fp)
                        p.FpGroups.Add(g.ToString())
                    Next
                End If
                p.MaxExpr = Str(row, "MaxExpr") : p.OrderBy = Str(row, "OrderBy")
                p.InsertColumns = Str(row, "InsertColumns") : p.InsertSelect = Str(row, "InsertSelect")
                p.HasIdentity = Convert.ToBoolean(row("HasIdentity"), CultureInfo.InvariantCulture)
                p.IsLate = Convert.ToBoolean(row("IsLate"), CultureInfo.InvariantCulture)
                p.ExcludedInfo = Str(row, "ExcludedInfo")
                p.LiveFp = Str(row, "LiveFp") : p.LiveStamp = Dt(row, "LiveStampUtc")
                p.StagedFp = Str(row, "StagedFp") : p.StagedStamp = Dt(row, "StagedStampUtc")
                p.RowsCopied = Convert.ToInt64(row("RowsCopied"), CultureInfo.InvariantCulture)
                list.Add(p)
            Next
            Return list
        End Function

#End Region

#Region "Step 8 one round trip the signature and every fingerprint"

        ' truncated to whole milliseconds
        Private Shared Function Floor(d As DateTime) As DateTime
            ' There are 10,000 ticks in a millisecond, so 12:00:00.1234567 loses 4,567 ticks and
            ' becomes 12:00:00.1230000, marked UTC.
            Return DateTime.SpecifyKind(New DateTime(d.Ticks - d.Ticks Mod 10000L), DateTimeKind.Utc)
        End Function

        ''' <summary>
        ''' Yields 1 only for ForceTwoPass; ProbeSql uses it to keep snapshot isolation off.
        ''' </summary>
        Private Function ModeValue() As Integer
            Return If(_opt.ConsistencyRequest = SilaReferenceConsistencyRequest.ForceTwoPass, 1, 0)
        End Function

        ' One batch: optionally the source information, t0 and the quick
        ' signature, then the fingerprint of every table. Snapshot isolation is
        ' used only when the source allows it and two passes were not forced.
        Private Function ProbeSql(includeInfo As Boolean, tables As List(Of RefTablePlan),
                                  withT0 As Boolean) As String
            Dim q As New StringBuilder()
            ' A blocked read gives up after 60 seconds instead of waiting indefinitely.
            q.Append("SET NOCOUNT ON; SET LOCK_TIMEOUT 60000; ")
            If includeInfo Then
                q.Append("DECLARE @mode int = ").Append(ModeValue().ToString(CultureInfo.InvariantCulture)).Append("; ")
                q.Append("DECLARE @snap int = (SELECT snapshot_isolation_state FROM sys.databases WHERE database_id = DB_ID()); ")
                ' Snapshot use needs mode 0 and snapshot_isolation_state 1 (ON) on the source; in
                ' that case the batch opens a snapshot transaction, so every fingerprint that
                ' follows reads the same committed state.
                q.Append("DECLARE @use bit = CASE WHEN @mode = 0 AND @snap = 1 THEN 1 ELSE 0 END; ")
                q.Append("DECLARE @t0 datetime2(7) = SYSUTCDATETIME(); ")
                q.Append("IF @use = 1 BEGIN SET TRANSACTION ISOLATION LEVEL SNAPSHOT; BEGIN TRANSACTION; END ")
                ' With includeInfo, result sets come in this order: the info row, then the quick
                ' signature, then one per table.
                q.Append("SELECT @t0 AS t0, @use AS snap, @snap AS snapstate, ")
                q.Append("(SELECT is_read_committed_snapshot_on FROM sys.databases WHERE database_id = DB_ID()) AS rcsi, ")
                q.Append("CAST(SERVERPROPERTY('ProductVersion') AS nvarchar(50)) AS ver, ")
                q.Append("CAST(DATABASEPROPERTYEX(DB_NAME(), 'Collation') AS nvarchar(128)) AS coll, @@SERVERNAME AS srv, DB_NAME() AS db; ")
                q.Append(VelratoReferenceSchemaCloner.QuickSignatureSql).Append("; ")
            ElseIf withT0 Then
                q.Append("SELECT SYSUTCDATETIME() AS t0; ")
            End If
            ' One fingerprint query per table, run against the live name, in list order;
            ' ParseFingerprints relies on this order.
            For Each plan In tables
                q.Append(plan.FingerprintSql(plan.LiveQ)).Append("; ")
            Next
            Return q.ToString()
        End Function

        ' Fingerprints each of the tables into its SourceFp / SourceRows in one
        ' source query.
        Private Function FetchFingerprints(tables As List(Of RefTablePlan), withT0 As Boolean) As DateTime
            ' Always called without the information block, and uses the data timeout rather than
            ' the command timeout.
            Dim ds As DataSet = _src.FillSet(ProbeSql(False, tables, withT0), _opt.DataTimeoutSeconds, Nothing)
            Dim t0 As DateTime = DateTime.MinValue
            Dim offset As Integer = 0
            If withT0 Then
                t0 = Floor(Convert.ToDateTime(ds.Tables(0).Rows(0)("t0"), CultureInfo.InvariantCulture))
                ' Skips the t0 result set, so the first table's result starts at index 1.
                offset = 1
            End If
            ParseFingerprints(ds, offset, tables)
            ' DateTime.MinValue is returned when no t0 was asked for.
            Return t0
        End Function

        ' One result set per table, in order.
        Private Shared Sub ParseFingerprints(ds As DataSet, offset As Integer, tables As List(Of RefTablePlan))
            ' Table i reads result set offset + i; with offset 1 and three tables, that is result
            ' sets 1, 2 and 3. Each result set must hold at least one row, and the row count comes
            ' back through the ByRef argument.
            For i As Integer = 0 To tables.Count - 1
                Dim rows As Long = 0
                tables(i).SourceFp = tables(i).FingerprintFrom(ds.Tables(offset + i).Rows(0), rows)
                tables(i).SourceRows = rows
            Next
        End Sub

#End Region

        ' ApplyGuard is the operator's opt-out of the write guard.
        Private Sub ApplyGuardNow()
            ' With the guard turned off, the guard result in Res is left as it was.
            If Not _opt.ApplyGuard Then Return
            ' anything the guard refuses stops the run
            Dim g As New VelratoReferenceGuardResult()
            SilaReferenceGuard.ApplyOn(_tgt, _policy, g)
            ' The guard result is stored before the status check, so the details are still visible
            ' when the guard stops the run.
            Res.Guard = g
            If g.Status <> VelratoReferenceStatus.Unset Then
                Throw New VelratoReferenceStopException(g.Status, "Write guard: " & g.Message)
            End If
        End Sub

        ''' <summary>
        ''' Plans every in-scope table, refuses the whole run before writing anything if
        ''' unclassified secret-looking columns exist, stores each plan, marks tables that are no
        ''' longer planned, records the settings used, and then reloads _plans from the database.
        ''' </summary>
        Private Sub BuildAndStorePlan(sr As SilaReferenceSchemaResult)
            Dim model As VelratoReferenceModel = sr.Model
            Dim plans As New List(Of RefTablePlan)()
            Dim secretProblems As New List(Of String)()
            Dim ordinal As Integer = 0
            ' late tables come after the rest, each group in schema/name order
            For Each t As RefTable In model.Tables.OrderBy(Function(x) If(_policy.IsLate(x.Schema, x.Name), 1, 0)) _
                                                   .ThenBy(Function(x) x.Key, StringComparer.Ordinal)
                If Not model.Scope.Contains(t.Schema) Then Continue For
                ordinal += 1
                plans.Add(PlanOne(t, ordinal, secretProblems, Res.UnclassifiedBinaryColumns))
            Next

            ' Checked before any Store call, so a refusal leaves the stored plans untouched; the
            ' message names at most ten columns.
            If secretProblems.Count > 0 Then
                Res.UnclassifiedSecretColumns.AddRange(secretProblems)
                Throw New VelratoReferenceStopException(VelratoReferenceStatus.UnclassifiedSecretColumn,
                    "Unclassified secret-looking column(s), nothing copied: " _
                    & String.Join(", ", secretProblems.Take(10)))
            End If

            For Each p In plans : Store(p) : Next

            ' tables no longer in the source are marked not refreshed; the copy
            ' keeps their data
            Dim map As New List(Of String)()
            ' The list holds every planned table, skipped ones included, so only tables missing
            ' from this plan are marked. An empty list skips the update, because an empty NOT IN
            ' list is not valid SQL.
            For Each p In plans : map.Add(VelratoReferenceSql.Lit(p.Key)) : Next
            If map.Count > 0 Then
                _tgt.NonQuery("UPDATE sila_ref.TableState SET Included = 0, " &
                    "SkipReason = N'no longer in the source (kept in the copy, not refreshed)' " &
                    "WHERE SchemaName + N'.' + TableName NOT IN (" & String.Join(",", map) & ")")
            End If

            ' the settings this plan was built with are recorded as those of
            ' this run
            _tgt.NonQuery("UPDATE sila_ref.Catalog SET PolicyHash = @p, AttachmentsEnabled = @a, " &
                          "SourceServer = @s, SourceDatabase = @d WHERE Id = 1", 0, New SqlClient.SqlParameter() {
                New SqlClient.SqlParameter("@p", SqlDbType.NVarChar, 64) With {.Value = _policy.Hash},
                New SqlClient.SqlParameter("@a", SqlDbType.Bit) With {.Value = _opt.AttachmentsEnabled},
                New SqlClient.SqlParameter("@s", SqlDbType.NVarChar, 256) With {.Value = _sourceServer},
                New SqlClient.SqlParameter("@d", SqlDbType.NVarChar, 256) With {.Value = _sourceDb}})
            ' The in-memory catalog values are kept in step with what was just written.
            _info.PolicyHash = _policy.Hash
            _info.AttachmentsEnabled = _opt.AttachmentsEnabled
            _info.SourceDatabase = _sourceDb

            ' Excludes the rows just marked as gone from the source. The reload picks up the
            ' fingerprints and stamps that Store kept or cleared, so _plans matches the stored
            ' state.
            Dim fresh As DataSet = _tgt.FillSet(
                "SELECT SchemaName, TableName, Ordinal, Included, SkipReason, PlanHash, StageDdl, " &
                "CopyColumns, FpGroups, MaxExpr, OrderBy, InsertColumns, InsertSelect, " &
                "HasIdentity, IsLate, ExcludedInfo, LiveFp, LiveStampUtc, StagedFp, " &
                "StagedStampUtc, RowsCopied " &
                "FROM sila_ref.TableState WHERE Included = 1 OR SkipReason NOT LIKE N'no longer in the source%' " &
                "ORDER BY Ordinal, SchemaName, TableName", 0, Nothing)
            _plans = ReadPlans(fresh.Tables(0))
        End Sub

        ''' <summary>
        ''' Decides whether a table is copied and how each column is treated. A skipped table
        ''' returns early with a hash of its skip reason, so a change of reason still changes
        ''' PlanHash.
        ''' </summary>
        Private Function PlanOne(t As RefTable, ordinal As Integer, secretProblems As List(Of String),
                                 unclassifiedBinary As List(Of String)) As RefTablePlan
            Dim p As New RefTablePlan()
            p.Schema = t.Schema : p.Name = t.Name : p.Ordinal = ordinal
            p.IsLate = _policy.IsLate(t.Schema, t.Name)

            Dim never As String = _policy.NeverCopyReason(t.Schema, t.Name)
            If never IsNot Nothing Then
                p.Included = False : p.SkipReason = "never copied: " & never
                p.PlanHash = VelratoReferenceSql.Sha256Hex("skip|" & p.SkipReason)
                Return p
            End If

            Dim copyCols As New List(Of RefColumn)()
            Dim excluded As New List(Of KeyValuePair(Of RefColumn, String))()
            ' Checks run in this order: computed columns are dropped entirely, rowversion columns
            ' and columns with a secret policy are excluded, unreviewed secret-looking names are
            ' reported, and large binary columns follow their binary policy.
            For Each c In t.Columns
                If c.IsComputed Then Continue For
                If c.IsRowVersion Then
                    excluded.Add(New KeyValuePair(Of RefColumn, String)(c, "rowversion: generated by the copy itself")) : Continue For
                End If
                Dim secretReason As String = _policy.SecretReason(t.Schema, t.Name, c.Name)
                If secretReason IsNot Nothing Then
                    excluded.Add(New KeyValuePair(Of RefColumn, String)(c, "secret: " & secretReason)) : Continue For
                End If
                ' These columns go into neither list; reporting them is enough, since
                ' BuildAndStorePlan stops the run when any were found.
                If _policy.LooksSecret(c.Name) AndAlso Not _policy.IsReviewedNotSecret(t.Schema, t.Name, c.Name) Then
                    secretProblems.Add(t.Key & "." & c.Name) : Continue For
                End If
                ' Only image and varbinary(max) (MaxLength -1) consult the binary policy; other
                ' binary columns are always copied.
                If c.BaseType = "image" OrElse (c.BaseType = "varbinary" AndAlso c.MaxLength = -1) Then
                    Dim bp As String = _policy.BinaryPolicyOf(t.Schema, t.Name, c.Name)
                    ' A column without its own policy uses the default but is still reported as
                    ' unclassified, which does not stop the run.
                    If bp Is Nothing Then
                        bp = _policy.DefaultBinaryPolicy
                        unclassifiedBinary.Add(t.Key & "." & c.Name)
                    End If
                    ' "never" and "attachments" compare case-insensitively; any other policy value
                    ' keeps the column.
                    If String.Equals(bp, "never", StringComparison.OrdinalIgnoreCase) Then
                        excluded.Add(New KeyValuePair(Of RefColumn, String)(c, "binary: never")) : Continue For
                    End If
                    If String.Equals(bp, "attachments", StringComparison.OrdinalIgnoreCase) AndAlso
                       Not _opt.AttachmentsEnabled Then
                        excluded.Add(New KeyValuePair(Of RefColumn, String)(c, "binary: attachments are off")) : Continue For
                    End If
                End If
                copyCols.Add(c)
            Next
            ' A table with every column excluded or dropped is skipped rather than copied as an
            ' empty shape.
            If copyCols.Count = 0 Then
                p.Included = False : p.SkipReason = "no copyable column"
                p.PlanHash = VelratoReferenceSql.Sha256Hex("skip|" & p.SkipReason)
                Return p
            End If

            p.Included = True
            p.CopyColumns = String.Join(",", copyCols.Select(Function(c) VelratoReferenceSql.Q(c.Name)))

            ' fingerprint columns: non-checksum types drop out, and the rest are
            ' grouped by 100
            Dim fpCols As List(Of String) = copyCols.Where(
                Function(c) Not NonChecksumTypes.Contains(c.BaseType)) _
                .Select(Function(c) VelratoReferenceSql.Q(c.Name)).ToList()
            For i As Integer = 0 To fpCols.Count - 1 Step 100
                p.FpGroups.Add(String.Join(",", fpCols.Skip(i).Take(100)))
            Next

            ' Index type 1 is the clustered index in sys.indexes numbering; the primary key is the
            ' fallback. With neither, OrderBy and MaxExpr keep their defaults.
            Dim idx As RefIndex = t.Indexes.FirstOrDefault(Function(i) i.IndexType = 1)
            If idx Is Nothing Then idx = t.Indexes.FirstOrDefault(Function(i) i.IsPrimaryKey)
            If idx IsNot Nothing AndAlso idx.Keys.Count > 0 Then
                p.OrderBy = String.Join(",",
                   idx.Keys.Select(Function(k) VelratoReferenceSql.Q(k.Name) & If(k.Descending, " DESC", " ASC")))
                ' Only the first key column feeds MaxExpr. If that column is computed or not
                ' found, OrderBy is still set but MaxExpr keeps its default.
                Dim kc As RefColumn = t.FindColumn(idx.Keys(0).Name)
                If kc IsNot Nothing AndAlso Not kc.IsComputed Then
                    ' bit becomes tinyint and uniqueidentifier becomes char(36); the large and
                    ' spatial types listed get an empty expression.
                    Select Case kc.BaseType
                        Case "bit" : p.MaxExpr = "CONVERT(tinyint," & VelratoReferenceSql.Q(kc.Name) & ")"
                        Case "uniqueidentifier" : p.MaxExpr = "CONVERT(char(36)," & VelratoReferenceSql.Q(kc.Name) & ")"
                        Case "text", "ntext", "image", "xml", "geography", "geometry", "hierarchyid", "sql_variant"
                            p.MaxExpr = String.Empty
                        Case Else : p.MaxExpr = VelratoReferenceSql.Q(kc.Name)
                    End Select
                End If
            End If

            p.HasIdentity = copyCols.Any(Function(c) c.IsIdentity)

            ' the stage carries the target collation
            Dim stage As New StringBuilder()
            ' The stage table has only the copied columns, each declared with the target
            ' collation.
            stage.Append("CREATE TABLE ").Append(p.StageQ).Append(" (")
            stage.Append(String.Join(", ", copyCols.Select(Function(c) c.StageColumnSql(_targetCollation)))).Append(")")
            p.StageDdl = stage.ToString()
            ' The column list and the select list stay aligned by position: copied columns take
            ' their own values and excluded ones take a typed empty value. Copied A and B with
            ' excluded S give (A,B,S) and (A,B,empty S).
            p.InsertColumns = String.Join(",",
               copyCols.Select(Function(c) VelratoReferenceSql.Q(c.Name)).Concat(
               excluded.Select(Function(e) VelratoReferenceSql.Q(e.Key.Name))))
            p.InsertSelect = String.Join(",",
               copyCols.Select(Function(c) VelratoReferenceSql.Q(c.Name)).Concat(
               excluded.Select(Function(e) e.Key.TypedEmptyCast())))
            ' One "name | reason" line per excluded column, separated by line feeds.
            p.ExcludedInfo = String.Join(Chr(10), excluded.Select(Function(e) e.Key.Name & " | " & e.Value))

            ' Covers every generated text, so any change to the DDL, columns, fingerprint groups,
            ' ordering or exclusions gives a new hash. Ordinal, IsLate and HasIdentity are not
            ' hashed, so a change in table order alone does not reset fingerprints.
            p.PlanHash = VelratoReferenceSql.Sha256Hex(String.Join("|",
                p.StageDdl, p.CopyColumns, JsonConvert.SerializeObject(p.FpGroups),
                p.MaxExpr, p.OrderBy, p.InsertColumns, p.InsertSelect, p.ExcludedInfo))

            Return p
        End Function

        ''' <summary>
        ''' An upsert on schema and table name: the UPDATE runs first, and the INSERT runs only when
        ''' it touched no row, so a new row starts with no fingerprints or stamps.
        ''' </summary>
        Private Sub Store(p As RefTablePlan)
            Dim args As SqlClient.SqlParameter() = {
                New SqlClient.SqlParameter("@s", SqlDbType.NVarChar, 128) With {.Value = p.Schema},
                New SqlClient.SqlParameter("@t", SqlDbType.NVarChar, 128) With {.Value = p.Name},
                New SqlClient.SqlParameter("@o", SqlDbType.Int) With {.Value = p.Ordinal},
                New SqlClient.SqlParameter("@i", SqlDbType.Bit) With {.Value = p.Included},
                New SqlClient.SqlParameter("@sr", SqlDbType.NVarChar, 400) With {.Value = p.SkipReason},
                New SqlClient.SqlParameter("@h", SqlDbType.NVarChar, 64) With {.Value = p.PlanHash},
                New SqlClient.SqlParameter("@dd", SqlDbType.NVarChar, -1) With {.Value = p.StageDdl},
                New SqlClient.SqlParameter("@cc", SqlDbType.NVarChar, -1) With {.Value = p.CopyColumns},
                New SqlClient.SqlParameter("@fg", SqlDbType.NVarChar, -1) With {.Value = JsonConvert.SerializeObject(p.FpGroups)},
                New SqlClient.SqlParameter("@mx", SqlDbType.NVarChar, 1000) With {.Value = p.MaxExpr},
                New SqlClient.SqlParameter("@ob", SqlDbType.NVarChar, 2000) With {.Value = p.OrderBy},
                New SqlClient.SqlParameter("@ic", SqlDbType.NVarChar, -1) With {.Value = p.InsertColumns},
                New SqlClient.SqlParameter("@is", SqlDbType.NVarChar, -1) With {.Value = p.InsertSelect},
                New SqlClient.SqlParameter("@id", SqlDbType.Bit) With {.Value = p.HasIdentity},
                New SqlClient.SqlParameter("@l", SqlDbType.Bit) With {.Value = p.IsLate},
                New SqlClient.SqlParameter("@ex", SqlDbType.NVarChar, -1) With {.Value = p.ExcludedInfo}}
            ' a changed plan clears the recorded live and staged fingerprints and
            ' stamps
            _tgt.NonQuery("UPDATE sila_ref.TableState SET Ordinal = @o, Included = @i, SkipReason = @sr, " &
                          "LiveFp = CASE WHEN PlanHash = @h THEN LiveFp ELSE NULL END, " &
                          "LiveStampUtc = CASE WHEN PlanHash = @h THEN LiveStampUtc ELSE NULL END, " &
                          "StagedFp = CASE WHEN PlanHash = @h THEN StagedFp ELSE NULL END, " &
                          "StagedStampUtc = CASE WHEN PlanHash = @h THEN StagedStampUtc ELSE NULL END, " &
                          "PlanHash = @h, StageDdl = @dd, CopyColumns = @cc, FpGroups = @fg, " &
                          "MaxExpr = @mx, OrderBy = @ob, InsertColumns = @ic, InsertSelect = @is, " &
                          "HasIdentity = @id, IsLate = @l, ExcludedInfo = @ex " &
                          "WHERE SchemaName = @s AND TableName = @t; " &
                          "IF @@ROWCOUNT = 0 INSERT sila_ref.TableState(SchemaName, TableName, Ordinal, " &
                          "Included, SkipReason, PlanHash, StageDdl, CopyColumns, FpGroups, MaxExpr, " &
                          "OrderBy, InsertColumns, InsertSelect, HasIdentity, IsLate, ExcludedInfo) " &
                          "VALUES (@s, @t, @o, @i, @sr, @h, @dd, @cc, @fg, @mx, @ob, @ic, @is, @id, @l, @ex);",
                  0, args)
        End Sub

#Region "Step 9 local state verified and re-staged only as far as needed"

        ''' <summary>
        ''' For each table, checks a leftover stage image against its recorded fingerprint and keeps
        ''' it or forgets it, optionally re-fingerprints the live table, and picks the stamp that
        ''' the table's state rests on.
        ''' </summary>
        Private Sub PrepareLocalState(fpTables As List(Of RefTablePlan))

            ' Names are compared case-insensitively, like SQL Server identifiers under most
            ' collations.
            Dim existing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each er As DataRow In _tgt.FillTable(
                "SELECT name FROM sys.tables WHERE schema_id = SCHEMA_ID(N'sila_ref_stg')").Rows
                existing.Add(Convert.ToString(er("name"), CultureInfo.InvariantCulture))
            Next

            ' the live tables are verified when asked for, or when the last
            ' verification is VerifyEveryDays old, and only on a usable copy
            Dim doVerify As Boolean
            ' Verification runs when it is requested or has never run; otherwise it runs when the
            ' age reaches VerifyEveryDays, which is at least 1. Last verified 36 hours ago is 1.5
            ' days, so a setting of 0 or 1 triggers it.
            If Not _opt.VerifyLocal AndAlso _info.LastVerifiedUtc.HasValue Then
                Dim age As TimeSpan = DateTime.UtcNow - _info.LastVerifiedUtc.Value
                doVerify = age.TotalDays >= Math.Max(1, _opt.VerifyEveryDays)
            Else
                doVerify = True
            End If
            ' An unusable copy is never verified, since its live tables were never confirmed to
            ' begin with.
            doVerify = doVerify AndAlso _info.IsUsable

            For Each p In fpTables
                _opt.Token.ThrowIfCancellationRequested()
                p.ForceReload = _opt.ForceFullReload
                If p.StagedFp.Length > 0 Then
                    Dim stageOk As Boolean = False
                    ' A missing stage table, or a fingerprint that no longer matches, means the
                    ' stage cannot be resumed.
                    If existing.Contains(p.StageName) Then
                        Try
                            Dim rows As Long = 0
                            stageOk = String.Equals(p.FingerprintFrom(_tgt.FillTable(p.FingerprintSql(p.StageQ)).Rows(0),
                                             rows), p.StagedFp, StringComparison.Ordinal)
                        Catch ex As SqlClient.SqlException When Not _opt.Token.IsCancellationRequested AndAlso
                                                                Not VelratoReferenceSql.IsConnectionLost(ex, _tgt)
                            stageOk = False
                        End Try
                    End If
                    If stageOk Then Res.TablesResumed += 1
                    If Not stageOk Then
                        p.StagedFp = String.Empty : p.StagedStamp = Nothing
                        ' Cleared in the database as well, so a later run will not trust this
                        ' stage either.
                        _tgt.NonQuery("UPDATE sila_ref.TableState SET StagedFp = NULL, StagedStampUtc = NULL " &
                                      "WHERE SchemaName = @s AND TableName = @t", 0, New SqlClient.SqlParameter() {
                            New SqlClient.SqlParameter("@s", SqlDbType.NVarChar, 128) With {.Value = p.Schema},
                            New SqlClient.SqlParameter("@t", SqlDbType.NVarChar, 128) With {.Value = p.Name}})
                    End If
                End If
                ' a live table that no longer matches its recorded fingerprint
                ' loses it, so it is copied again
                If doVerify AndAlso p.LiveFp.Length > 0 AndAlso
                   _policy.GuardAllowReason(p.Schema, p.Name) Is Nothing Then
                    Dim liveRows As Long = 0
                    If Not String.Equals(p.FingerprintFrom(_tgt.FillTable(p.FingerprintSql(p.LiveQ)).Rows(0),
                                        liveRows), p.LiveFp, StringComparison.Ordinal) Then
                        p.LiveFp = String.Empty : p.LiveStamp = Nothing
                    End If
                    ' Set when at least one table was verified; Commit passes it on as Verified.
                    Res.LocalVerificationRan = True
                End If
                ' A surviving stage image takes precedence over the live stamp.
                p.Stamp = If(p.StagedFp.Length > 0, p.StagedStamp, p.LiveStamp)
            Next
        End Sub

#End Region

#Region "Step 12 swap"

        ''' <summary>
        ''' The failure is added to Res first, so it still counts toward TablesFailed when writing
        ''' LastError fails; that write is best effort.
        ''' </summary>
        Private Sub Fail(p As RefTablePlan, message As String)
            Dim f As New VelratoReferenceTableFailure() With {.Table = p.Key, .Reason = VelratoReferenceSql.FirstLine(message)}
            Res.Failures.Add(f)
            Try
                _tgt.NonQuery("UPDATE sila_ref.TableState SET LastError = @e WHERE SchemaName = @s AND TableName = @t", 0, New SqlClient.SqlParameter() {
                   New SqlClient.SqlParameter("@e", SqlDbType.NVarChar, -1) With {.Value = f.Reason},
                   New SqlClient.SqlParameter("@s", SqlDbType.NVarChar, 128) With {.Value = p.Schema},
                   New SqlClient.SqlParameter("@t", SqlDbType.NVarChar, 128) With {.Value = p.Name}})
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Counts as copied every table with a live or a staged fingerprint. Of five tables, two
        ''' staged, two live only and one with neither, two are swapped and four count as copied.
        ''' </summary>
        Private Sub Commit(fpTables As List(Of RefTablePlan), asOf As DateTime?, rule As String, mode As String,
                           consistent As Boolean)
            ' every table with a staged image is swapped, in key order
            Dim toSwap As List(Of RefTablePlan) = fpTables.Where(Function(p) p.StagedFp.Length > 0).OrderBy(Function(p) p.Key, StringComparer.Ordinal).ToList()
            Dim copied As Integer = fpTables.Where(Function(p) p.LiveFp.Length > 0 OrElse p.StagedFp.Length > 0).Count()
            Dim update As New CatalogUpdate() With {
                .AsOf = asOf, .Rule = rule, .Mode = mode, .Consistent = consistent,
                .Copied = copied, .Skipped = Res.TablesSkipped, .Verified = Res.LocalVerificationRan}
            ' The test hook receives the swap count before any table is swapped.
            If _opt.TestHook IsNot Nothing Then _opt.TestHook.Invoke("swap", CLng(toSwap.Count))
            SwapTables(toSwap, update)

            ' the stage tables left over are dropped
            For Each er As DataRow In _tgt.FillTable(
                "SELECT name FROM sys.tables WHERE schema_id = SCHEMA_ID(N'sila_ref_stg')").Rows
                _tgt.NonQuery("DROP TABLE " & VelratoReferenceSql.Q("sila_ref_stg", Convert.ToString(er("name"), CultureInfo.InvariantCulture)))
            Next

            ' the company name is recorded in the catalog when the copy has the
            ' company table and its columns
            _tgt.NonQuery("IF OBJECT_ID(N'dbo.TblCompany') IS NOT NULL AND COL_LENGTH(N'dbo.TblCompany', N'ComName') IS NOT NULL AND COL_LENGTH(N'dbo.TblCompany', N'ComNo') IS NOT NULL " &
                "EXEC(N'UPDATE sila_ref.Catalog SET CompanyName = (SELECT TOP (1) CONVERT(nvarchar(400), ComName) FROM dbo.TblCompany ORDER BY ComNo) WHERE Id = 1')")
        End Sub

#End Region

#Region "Progress"

        ''' <summary>
        ''' Does nothing without a callback. Errors from the callback are swallowed, so an observer
        ''' cannot stop the copy. With 20 seconds elapsed and 1,000 of 5,000 rows done, the estimate
        ''' is 20 × 4,000 / 1,000 = 80 seconds.
        ''' </summary>
        Friend Sub Progress(phase As String, table As String)
            If _opt.Progress Is Nothing Then Return
            Try
                Dim p As New SilaReferenceProgress()
                p.Phase = phase : p.CurrentTable = table
                p.TablesDone = _tablesDone : p.TablesTotal = Res.TablesTotal
                p.RowsCopied = _rowsDone
                p.BytesReceived = If(_src IsNot Nothing, _src.BytesReceived(), 0L)
                If _rowsDone > 0 AndAlso _rowsTotal > _rowsDone Then
                    p.EstimatedRemainingSeconds = _sw.Elapsed.TotalSeconds * (_rowsTotal - _rowsDone) / _rowsDone
                End If
                _opt.Progress.Invoke(p)
            Catch
            End Try
        End Sub

#End Region

#Region "Value objects"

        ''' <summary>
        ''' Holds catalog row Id 1 as read by LoadState and kept current by BuildAndStorePlan.
        ''' </summary>
        Private NotInheritable Class InfoRow
            Public SourceServer As String = String.Empty
            Public SourceDatabase As String = String.Empty
            Public QuickSignature As String = String.Empty
            Public PolicyHash As String = String.Empty
            Public AttachmentsEnabled As Boolean
            Public IsUsable As Boolean
            Public LastVerifiedUtc As DateTime?
            Public SchemaFingerprint As String = String.Empty
        End Class

        ''' <summary>
        ''' Handler for SqlBulkCopy's rows-copied notifications. Base holds the rows already done
        ''' before this table, so _rowsDone keeps counting across tables: with Base 10,000 and 2,500
        ''' rows copied, it becomes 12,500.
        ''' </summary>
        Private NotInheritable Class StageProgress
            Public Run As RefreshRun
            Public Plan As RefTablePlan
            Public Base As Long
            Public Sub OnRows(sender As Object, e As SqlClient.SqlRowsCopiedEventArgs)
                ' Setting Abort asks SqlBulkCopy to stop the copy once cancellation has been
                ' requested.
                If Run._opt.Token.IsCancellationRequested Then e.Abort = True
                Run._rowsDone = Base + e.RowsCopied
                If Run._opt.TestHook IsNot Nothing Then Run._opt.TestHook.Invoke("rows:" & Plan.Name, e.RowsCopied)
                Run.Progress("copy", Plan.Key)
            End Sub
        End Class

        ''' <summary>
        ''' Catalog values gathered in Commit and passed to SwapTables with the tables to swap.
        ''' </summary>
        Private NotInheritable Class CatalogUpdate
            Public AsOf As DateTime?
            Public Rule As String = String.Empty
            Public Mode As String = String.Empty
            Public Consistent As Boolean
            Public Copied As Integer
            Public Skipped As Integer
            Public Verified As Boolean
        End Class

#End Region

    End Class

#End Region

End Class
