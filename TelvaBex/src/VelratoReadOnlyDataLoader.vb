' Runs SQL reads whose first word must be SELECT or WITH and returns DataTable, DataSet or scalar
' results, either synchronously on the calling thread or on the thread pool (mostly through
' RunReadOffUi). Each read resolves a connection string, usually through GetConnectionString,
' which maps it through the classification display source. Each read checks its statements with
' EnsureReadOnlySql and opens its own SqlConnection. A session cache of tables and scalars belongs
' to one CacheReadScope; when the resolved connection string changes, a new scope starts, both
' caches are cleared, and loads begun under the old scope are not published. Preflight reads run a
' guard query and the real query in one batch, and invoice display reads take the posting lock and
' apply a frozen line order inside one transaction.
Imports System.Data.SqlClient
Imports System.Threading

Public Module VelratoReadOnlyDataLoader
    ''' <summary>
    ''' تُطلق بعد محاولة إلغاء قراءة تعمل في الخلفية. القيمة هي زمن الإلغاء بالمللي ثانية
    ''' مقيساً بـ Stopwatch (elapsedMilliseconds).
    ''' </summary>
    Public Event BackgroundCancellationCompleted(elapsedMilliseconds As Long)
    ''' <summary>
    ''' Guards CurrentCacheScope, both cache dictionaries and the PendingTables map of each scope.
    ''' Every access to these in this module happens inside a SyncLock on this object, including
    ''' IsCurrentCacheScope, which is only called with the lock held.
    ''' </summary>
    Private ReadOnly SessionCacheLock As New Object()
    ''' <summary>
    ''' The scope the cached entries belong to. It is Nothing before the first capture and again
    ''' after ClearSessionCache, and either state makes every previously captured scope stale.
    ''' </summary>
    Private CurrentCacheScope As CacheReadScope
    ''' <summary>
    ''' Tables are stored as copies and handed out as copies, so a caller that edits its result
    ''' cannot change what the next caller reads. Keys compare ordinally, so "Accounts" and
    ''' "accounts" are separate entries.
    ''' </summary>
    Private ReadOnly SessionCache As New Dictionary(Of String, DataTable)(StringComparer.Ordinal)
    ''' <summary>
    ''' Holds cached scalar results and also the Boolean True markers that record a passed session
    ''' preflight, so both kinds of entry share one key space and must not reuse each other's keys.
    ''' </summary>
    Private ReadOnly SessionScalarCache As New Dictionary(Of String, Object)(StringComparer.Ordinal)

    ''' <summary>
    ''' Returns the current scope. It creates a new scope, and clears both caches, when there is no
    ''' scope yet or when GetConnectionString now resolves a string that differs ordinally from the
    ''' scope's string. Callers capture the scope before a load starts and pass it along, so late
    ''' results can be checked against it. Example: the scope was built for string A and the session
    ''' switches to B. The next capture clears the caches and creates a B scope, and an A load that
    ''' finishes afterwards fails IsCurrentCacheScope and is not stored. If GetConnectionString
    ''' throws, the exception leaves the lock and nothing changes.
    ''' </summary>
    Friend Function CaptureCacheReadScope() As CacheReadScope
        SyncLock SessionCacheLock
            Dim connectionString = GetConnectionString()
            If CurrentCacheScope Is Nothing OrElse
               Not String.Equals(CurrentCacheScope.ConnectionString, connectionString, StringComparison.Ordinal) Then
                SessionCache.Clear()
                SessionScalarCache.Clear()
                CurrentCacheScope = New CacheReadScope(connectionString)
            End If
            Return CurrentCacheScope
        End SyncLock
    End Function

    ''' <summary>
    ''' A scope counts as current only if it is the same object as CurrentCacheScope and its string
    ''' still equals what GetConnectionString returns now. The second test catches a connection
    ''' change that no CaptureCacheReadScope call has yet noticed. The caller must already hold
    ''' SessionCacheLock.
    ''' </summary>
    Private Function IsCurrentCacheScope(scope As CacheReadScope) As Boolean
        Return Object.ReferenceEquals(scope, CurrentCacheScope) AndAlso
               String.Equals(scope.ConnectionString, GetConnectionString(), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Synchronous read on the calling thread against the display-source string. It blocks until
    ''' the whole table is filled.
    ''' </summary>
    Public Function ExecuteDataTable(sql As String, Optional commandTimeoutSeconds As Integer = 30) As DataTable
        Return ExecuteDataTableWithConnection(sql, commandTimeoutSeconds, GetConnectionString())
    End Function

    Public Function ExecuteDataTable(sql As String, parameters As IEnumerable(Of SqlParameter), Optional commandTimeoutSeconds As Integer = 30) As DataTable
        Return ExecuteDataTableWithConnection(sql, commandTimeoutSeconds, GetConnectionString(), parameters)
    End Function

    ''' <summary>
    ''' Synchronous single-table read. Null or blank SQL returns a new empty table without opening a
    ''' connection. Text that does not start with SELECT or WITH throws before any connection
    ''' exists. The table is filled through SqlDataAdapter, and parameters are copied into the
    ''' command rather than attached.
    ''' </summary>
    Friend Function ExecuteDataTableWithConnection(sql As String, commandTimeoutSeconds As Integer, connectionString As String,
                                                   Optional parameters As IEnumerable(Of SqlParameter) = Nothing) As DataTable
        Dim perfCaller As String = Nothing, perfWatch As Stopwatch = Nothing
        ' The stopwatch and the stack walk cost something, so they only happen when tracing is on
        ' at the start of the call. Otherwise perfWatch stays Nothing and the trace write at the
        ' end is skipped.
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            perfWatch = Stopwatch.StartNew()
            perfCaller = ResolveLoaderCallerName()
        End If

        Dim safeSql = If(sql, String.Empty).Trim()
        If safeSql = String.Empty Then
            Return New DataTable()
        End If
        EnsureReadOnlySql(safeSql)

        Dim dt As DataTable
        Using connection As New SqlConnection(connectionString)
            Using cmd As New SqlCommand(safeSql, connection)
                cmd.CommandType = CommandType.Text
                ' Keeps the timeout at one second or more. SqlCommand treats 0 as no limit and
                ' rejects negative values, so callers passing 0 or -5 both get 1.
                cmd.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                ' The command receives clones, so the caller's SqlParameter objects never join
                ' this command's collection and can be passed to another read afterwards.
                AddClonedParameters(cmd, parameters)

                Using adapter As New SqlDataAdapter(cmd)
                    Dim table As New DataTable()
                    ' Fill opens the closed connection itself and closes it again when done, so no
                    ' explicit Open is needed on this path.
                    adapter.Fill(table)
                    dt = table
                End Using
            End Using
        End Using

        If perfWatch IsNot Nothing Then
            perfWatch.Stop()
            ' Reached only when the read succeeded; an exception from Fill skips the stop and the
            ' trace write.
            SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, CountResultRows(dt), perfCaller)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Reads the invoice display statements on one connection and transaction; when an invoice and sheet are given the
    ''' lines are ordered by the opening stamp.
    ''' </summary>
    Friend Function ExecuteInvoiceDisplayReadAsync(queries As IEnumerable(Of String),
                                                   capturedConnectionString As String,
                                                   Optional orderInvoice As Long = 0,
                                                   Optional orderSheet As Long = 0) As Task(Of DataSet)
        ' The argument checks run on the calling thread before any task exists, so bad input
        ' throws directly instead of faulting the returned task.
        If String.IsNullOrWhiteSpace(capturedConnectionString) Then
            Throw New ArgumentException("Captured company source required.", NameOf(capturedConnectionString))
        End If
        If queries Is Nothing Then Throw New ArgumentNullException(NameOf(queries))
        ' Each statement may first get the memory-grant hint. It is then checked for read-only;
        ' the hint is only appended at the end, so the first word does not change. The array is
        ' built once, so the later Any test and the Select calls see the same texts.
        Dim sqlQueries = queries.Select(Function(sql) CapInvoiceDisplayGrant(sql)).ToArray()
        If sqlQueries.Length = 0 Then Throw New ArgumentException("Read statements required.", NameOf(queries))
        For Each sql As String In sqlQueries
            EnsureReadOnlySql(sql)
        Next
        ' The whole read, including the connection open and any lock wait, runs on the thread pool
        ' inside SilaInvoiceDocumentPostingService.RetryDisplayRead. Each time the delegate is
        ' invoked it opens its own connection and transaction, so a repeated invocation starts
        ' from a clean state.
        Return Task.Run(Function() SilaInvoiceDocumentPostingService.RetryDisplayRead(
            Function()
                Using source As New SqlConnection(capturedConnectionString)
                    source.Open()
                    ' Keyed posting locks allow a snapshot read; otherwise the read is
                    ' read committed under the shared posting lock.
                    Dim keyedReads = SilaPostingLocks.KeyedAvailable(source, Nothing)
                    ' The transaction is committed explicitly on both success paths. Any exception
                    ' leaves the Using, which disposes the uncommitted transaction and so rolls it
                    ' back.
                    Using transaction = source.BeginTransaction(
                        If(keyedReads, IsolationLevel.Snapshot, IsolationLevel.ReadCommitted))
                        ' The single-batch path needs a positive invoice and sheet, the
                        ' InvoiceEntryBatch switch on, and no statement containing @invoice,
                        ' @sheet or @qaid in any letter case. Example: invoice 12, sheet 3 and a
                        ' statement with "WHERE h.Id = @Sheet" fall through to the
                        ' separate-command path below. The same values with no such names take
                        ' this batch path.
                        If orderInvoice > 0 AndAlso orderSheet > 0 AndAlso VelratoStartupPerformanceSwitches.InvoiceEntryBatch AndAlso
                           Not sqlQueries.Any(Function(sql) sql.IndexOf("@invoice", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                               sql.IndexOf("@sheet", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                               sql.IndexOf("@qaid", StringComparison.OrdinalIgnoreCase) >= 0) Then
                            ' The opening stamp and the display statements are read in one batch.
                            Dim invoiceLockPrelude =
                                If(SilaPostingLocks.TryEnterRead(source, transaction), "",
                                "DECLARE @result int; EXEC @result=sys.sp_getapplock @Resource=N'Velrato.Invoice.InventoryPosting',@LockMode=N'Shared',@LockOwner=N'Transaction',@LockTimeout=20000; IF @result<0 THROW 51000,N'تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1;" & Environment.NewLine)
                            ' Line-order readiness is checked inside the same transaction. The
                            ' order clause built for alias b is applied to every statement before
                            ' they are sent, so the opening stamp and the display rows use one
                            ' ordering.
                            Dim frozenLineOrder = VelratoDocumentLineOrder.IsReady(source, transaction, True)
                            Dim stampOrderSql = VelratoDocumentLineOrder.OrderSql(frozenLineOrder, "b")
                            Dim stampReadOrderSql As String = Nothing
                            ' The prelude, the opening stamp read and the order-adjusted display
                            ' statements are handed over together with this connection and
                            ' transaction, and the resulting DataSet is what this path returns.
                            Dim stampedDataSet = SilaInvoiceLineOrderService.ReadOpeningStampWithDisplay(
                                source, transaction, orderInvoice, orderSheet, invoiceLockPrelude,
                                sqlQueries.Select(Function(sql) SilaInvoiceLineOrderService.ApplyReadOrder(sql,
                                stampOrderSql)), stampReadOrderSql)
                            SilaInvoiceLineOrderService.AttachReadOrder(stampedDataSet, stampReadOrderSql, frozenLineOrder)
                            ' The commit happens only after the DataSet is complete and the read
                            ' order is attached. The posting lock taken with the Transaction owner
                            ' ends with the commit.
                            transaction.Commit()
                            Return stampedDataSet
                        End If
                        ' Fallback path: the posting read lock is taken on the transaction before
                        ' any stamp or display statement runs. The display reads therefore happen
                        ' under the lock here too, just as in the batch path.
                        SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(source, transaction)
                        Dim stampReadOrderSql2 As String = Nothing
                        Dim frozenLineOrder2 = False
                        ' Without a positive invoice and sheet, the statements run unchanged and
                        ' no read order is attached. With both positive, the stamp is read under
                        ' the lock already held, and the order clause is applied to each
                        ' statement.
                        Dim frozenLineOrderSql = sqlQueries
                        If orderInvoice > 0 AndAlso orderSheet > 0 Then
                            stampReadOrderSql2 = SilaInvoiceLineOrderService.ReadOpeningStampWithLockHeld(source, transaction, orderInvoice, orderSheet)
                            frozenLineOrder2 = VelratoDocumentLineOrder.IsReady(source, transaction, True)
                            Dim readOrderSql2 = VelratoDocumentLineOrder.OrderSql(frozenLineOrder2, "b")
                            frozenLineOrderSql = sqlQueries.Select(Function(sql) SilaInvoiceLineOrderService.ApplyReadOrder(sql, readOrderSql2)).ToArray()
                        End If
                        ' All statements go in one command, joined by a semicolon and a new line.
                        ' Fill creates one table per result set in order, named Table, Table1 and
                        ' so on. The timeout is fixed at 60 seconds whatever the caller asked for.
                        Using command = New SqlCommand(String.Join(";" & Environment.NewLine, frozenLineOrderSql), source, transaction)
                            command.CommandTimeout = 60
                            Using display = New SqlDataAdapter(command)
                                Dim displaySet As New DataSet()
                                display.Fill(displaySet)
                                ' This stays Nothing when no invoice and sheet were given, so the
                                ' DataSet is returned without an attached read order.
                                If stampReadOrderSql2 IsNot Nothing Then
                                    SilaInvoiceLineOrderService.AttachReadOrder(displaySet, stampReadOrderSql2, frozenLineOrder2)
                                End If
                                transaction.Commit()
                                Return displaySet
                            End Using
                        End Using
                    End Using
                End Using
            End Function))
    End Function

    ''' <summary>Caps the memory grant of a plain SELECT at five percent when the switch is on.</summary>
    Friend Function CapInvoiceDisplayGrant(sql As String) As String
        ' Returns the text unchanged when the switch is off, when it is blank, when it ends in a
        ' semicolon, when its first word is not SELECT, or when OPTION appears anywhere in it.
        ' Otherwise the hint is appended to the right-trimmed text. Example: "SELECT a FROM t   "
        ' becomes "SELECT a FROM t OPTION (MAX_GRANT_PERCENT = 5)", while "WITH x AS (...) SELECT
        ' ..." stays as it is.
        If Not VelratoStartupPerformanceSwitches.InvoiceDisplayGrantCap Then
            Return sql
        End If
        Dim trimmedSql = If(sql, String.Empty).TrimEnd()
        If trimmedSql.Length = 0 OrElse trimmedSql.EndsWith(";", StringComparison.Ordinal) Then
            Return sql
        End If
        If Not trimmedSql.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
            Return sql
        End If
        ' The search is a plain case-insensitive substring test. A column such as OptionCode, or
        ' the word inside a string literal, also suppresses the hint, so an existing OPTION clause
        ' is never duplicated.
        If trimmedSql.IndexOf("OPTION", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return sql
        End If
        Return trimmedSql & " OPTION (MAX_GRANT_PERCENT = 5)"
    End Function

    ''' <summary>
    ''' Lets a caller resolve the display-source string once, on its own thread, and pass it to the
    ''' Captured methods. Those reads then use that string even if the session's connection changes
    ''' before they run.
    ''' </summary>
    Friend Function CaptureCompanySource() As String
        Return GetConnectionString()
    End Function

    ''' <summary>Executes a read-only query against an already captured company source.</summary>
    Friend Function ExecuteCapturedDataTableAsync(sql As String, capturedConnectionString As String,
                                                  Optional commandTimeoutSeconds As Integer = 30,
                                                  Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        ' The captured string is used as given, with no second pass through GetConnectionString.
        ' There is also no check of the session's current connection at execution time.
        If String.IsNullOrWhiteSpace(capturedConnectionString) Then
            Throw New ArgumentException("Captured company source required.", NameOf(capturedConnectionString))
        End If
        Return ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, capturedConnectionString, cancellationToken)
    End Function

    ''' <summary>Executes a cancellable parameterized read-only query against an already captured company source.</summary>
    Friend Function ExecuteCapturedParameterizedDataTableAsync(sql As String, capturedConnectionString As String,
                                                               parameters As IEnumerable(Of SqlParameter),
                                                               Optional commandTimeoutSeconds As Integer = 30,
                                                               Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        ' Same as the call above but with parameters, which are cloned into the command later, so
        ' the caller's parameter objects stay free for reuse.
        If String.IsNullOrWhiteSpace(capturedConnectionString) Then
            Throw New ArgumentException("Captured company source required.", NameOf(capturedConnectionString))
        End If
        Return ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, capturedConnectionString, cancellationToken,
                                                   Nothing, parameters)
    End Function

    ''' <summary>Executes read statements as one batch against an already captured company source.</summary>
    Friend Function ExecuteCapturedDataSetBatchAsync(sqlQueries As String(), capturedConnectionString As String,
                                                     Optional commandTimeoutSeconds As Integer = 30,
                                                     Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataSet)
        If String.IsNullOrWhiteSpace(capturedConnectionString) Then
            Throw New ArgumentException("Captured company source required.", NameOf(capturedConnectionString))
        End If
        ' The array is copied before the asynchronous work starts, so changing the caller's array
        ' afterwards cannot alter what runs. A null array becomes empty and yields an empty
        ' DataSet.
        Return ExecuteDataSetWithConnectionAsync(If(sqlQueries Is Nothing, New String() {}, DirectCast(sqlQueries.Clone(), String())),
                                                 Nothing, commandTimeoutSeconds, capturedConnectionString,
                                                 cancellationToken, useSingleBatch:=True)
    End Function

    ''' <summary>
    ''' Executes read statements against an already captured company source in one serializable transaction; each
    ''' statement fills its own table. With invoice line ordering the posting read lock is taken and the line order applied.
    ''' </summary>
    Friend Function ExecuteCapturedReadBatchAsync(queries As IEnumerable(Of String), capturedConnectionString As String,
                                                  Optional parameters As IEnumerable(Of SqlParameter) = Nothing,
                                                  Optional commandTimeoutSeconds As Integer = 30,
                                                  Optional cancellationToken As CancellationToken = Nothing,
                                                  Optional invoiceLineOrdering As Boolean = False) As Task(Of DataSet)
        ' Validation and the read-only checks run on the calling thread. Statements here are not
        ' trimmed, and a blank one fails EnsureReadOnlySql because its first word is empty.
        If String.IsNullOrWhiteSpace(capturedConnectionString) Then
            Throw New ArgumentException("Captured company source required.", NameOf(capturedConnectionString))
        End If
        If queries Is Nothing Then Throw New ArgumentNullException(NameOf(queries))
        Dim sqlQueries = queries.ToArray()
        If sqlQueries.Length = 0 Then Throw New ArgumentException("Read statements required.", NameOf(queries))
        For Each sql As String In sqlQueries
            EnsureReadOnlySql(sql)
        Next
        ' The parameters are cloned once here, detached from the caller. Each command below then
        ' gets a fresh clone of every one, because a SqlParameter can belong to only one command's
        ' collection at a time. Null parameters are not filtered out on this path.
        Dim sourceParameters = If(parameters, Enumerable.Empty(Of SqlParameter)()).
            Select(Function(parameter) DirectCast(DirectCast(parameter, ICloneable).Clone(), SqlParameter)).ToArray()
        ' Passing the token to Task.Run means a token already cancelled before the task starts
        ' gives a cancelled task without the body running.
        Return Task.Run(Function()
                            Dim results As New DataSet()
                            Try
                                cancellationToken.ThrowIfCancellationRequested()
                                Using source As New SqlConnection(capturedConnectionString)
                                    ' Blocks this thread-pool thread until the open completes.
                                    ' Cancelling the token during the open surfaces as an
                                    ' exception that the Catch below rethrows.
                                    source.OpenAsync(cancellationToken).GetAwaiter().GetResult()
                                    ' Serializable isolation keeps the rows read by earlier
                                    ' statements locked until the commit, so all statements of the
                                    ' batch read data that is consistent across them.
                                    Using transaction = source.BeginTransaction(IsolationLevel.Serializable)
                                        Dim frozenLineOrderSql As String = Nothing
                                        If invoiceLineOrdering Then
                                            SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(source, transaction)
                                            ' The lock is taken and the order clause built once,
                                            ' before the first statement. The same clause is then
                                            ' applied to every statement in the loop.
                                            frozenLineOrderSql = VelratoDocumentLineOrder.OrderSql(source, transaction, True, "b")
                                        End If
                                        For queryIndex = 0 To sqlQueries.Length - 1
                                            cancellationToken.ThrowIfCancellationRequested()
                                            Using command = New SqlCommand(
                                                If(invoiceLineOrdering, SilaInvoiceLineOrderService.ApplyReadOrder(sqlQueries(queryIndex), frozenLineOrderSql), sqlQueries(queryIndex)),
                                                source, transaction)
                                                ' The caller's value is used without the one-second
                                                ' floor applied elsewhere, so 0 lets the command run
                                                ' with no time limit.
                                                command.CommandTimeout = commandTimeoutSeconds
                                                For Each parameter In sourceParameters
                                                    command.Parameters.Add(DirectCast(DirectCast(parameter, ICloneable).Clone(), SqlParameter))
                                                Next
                                                ' Cancelling the token while Fill runs calls
                                                ' SqlCommand.Cancel on this command. The
                                                ' registration is disposed before the command, so no
                                                ' cancel reaches a disposed command.
                                                Using linked = cancellationToken.Register(Sub() CancelCommand(command))
                                                    Using adapter = New SqlDataAdapter(command)
                                                        ' Each statement fills a table named "Table" plus
                                                        ' its zero-based index, formatted with the invariant
                                                        ' culture; for example, the third statement fills
                                                        ' Table2.
                                                        adapter.Fill(results, "Table" & queryIndex.ToString(System.Globalization.CultureInfo.InvariantCulture))
                                                    End Using
                                                End Using
                                            End Using
                                        Next
                                        cancellationToken.ThrowIfCancellationRequested()
                                        ' Cancellation is checked once more after the last
                                        ' statement. A cancel that arrives then still throws, so
                                        ' the results are dropped and the uncommitted transaction
                                        ' is rolled back on dispose.
                                        transaction.Commit()
                                    End Using
                                End Using
                                Return results
                            Catch
                                ' The partly filled DataSet is disposed before the exception is
                                ' rethrown, so a faulted task never hands out partial results.
                                results.Dispose()
                                Throw
                            End Try
                        End Function, cancellationToken)
    End Function

    ''' <summary>
    ''' Thread-pool read with cancellation. The connection string is resolved here on the calling
    ''' thread, so a missing connection throws before any task is created.
    ''' </summary>
    Public Function ExecuteDataTableAsync(sql As String, Optional commandTimeoutSeconds As Integer = 30,
                                          Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Return ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, GetConnectionString(), cancellationToken)
    End Function

    ''' <summary>Executes an asynchronous parameterized read-only table query.</summary>
    Public Function ExecuteDataTableAsync(sql As String, parameters As IEnumerable(Of SqlParameter),
                                         Optional commandTimeoutSeconds As Integer = 30,
                                         Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Return ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, GetConnectionString(), cancellationToken,
                                                 Nothing, parameters)
    End Function

    ''' <summary>
    ''' Executes a cancellable read-only query after the caller's validation has run on the same open connection.
    ''' </summary>
    Public Function ExecuteValidatedDataTableAsync(sql As String,
                                                   validateConnectionAsync As Func(Of SqlConnection, CancellationToken, Task),
                                                   Optional commandTimeoutSeconds As Integer = 30,
                                                   Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        ' The validator is required. It runs on the opened connection before the query command
        ' exists, and anything it throws ends the read before the query runs.
        If validateConnectionAsync Is Nothing Then Throw New ArgumentNullException(NameOf(validateConnectionAsync))
        Return ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, GetConnectionString(), cancellationToken,
                                                 validateConnectionAsync)
    End Function

    ''' <summary>
    ''' Executes a parameterized read-only query after the caller's validation has run on the same open connection.
    ''' </summary>
    Public Function ExecuteValidatedDataTableAsync(sql As String,
                                                   validateConnectionAsync As Func(Of SqlConnection, CancellationToken, Task),
                                                   parameters As IEnumerable(Of SqlParameter),
                                                   Optional commandTimeoutSeconds As Integer = 30,
                                                   Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        If validateConnectionAsync Is Nothing Then Throw New ArgumentNullException(NameOf(validateConnectionAsync))
        Return ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, GetConnectionString(), cancellationToken,
                                                 validateConnectionAsync, parameters)
    End Function

    ''' <summary>
    ''' Runs a guard query and the final query in one batch on the same connection. The final table is returned only when
    ''' the guard yields no rows; otherwise the factory's exception is thrown with the names the guard returned.
    ''' </summary>
    Friend Function ExecutePreflightDataTableAsync(sql As String, preflightSql As String,
                                                   preflightExceptionFactory As Func(Of IReadOnlyList(Of String), Exception),
                                                   parameters As IEnumerable(Of SqlParameter),
                                                   Optional commandTimeoutSeconds As Integer = 30,
                                                   Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        ' A blank main query returns a finished empty table before the preflight text is checked
        ' at all. A blank preflight with a real query throws. Both texts must start with SELECT or
        ' WITH.
        If preflightExceptionFactory Is Nothing Then Throw New ArgumentNullException(NameOf(preflightExceptionFactory))
        Dim safeSql = If(sql, String.Empty).Trim()
        Dim safePreflight = If(preflightSql, String.Empty).Trim()
        If safeSql = String.Empty Then Return Task.FromResult(New DataTable())
        If safePreflight = String.Empty Then Throw New ArgumentException("Preflight SQL is required.", NameOf(preflightSql))
        EnsureReadOnlySql(safeSql)
        EnsureReadOnlySql(safePreflight)
        ' Resolved here on the calling thread rather than inside the task, so a connection change
        ' after this call does not redirect this read.
        Dim resolvedConnection = GetConnectionString()
        Return RunReadOffUi(Function(driverToken) ExecutePreflightDataTableCoreAsync(safeSql, safePreflight, preflightExceptionFactory,
                                                                                     parameters, commandTimeoutSeconds,
                                                                                      resolvedConnection,
                                                                                      driverToken), cancellationToken)
    End Function

    ''' <summary>
    ''' Like the preflight read, but once the guard has passed for a cache key in this session the query runs directly.
    ''' A missing column or object drops the cached pass and the guard runs again.
    ''' </summary>
    Friend Function ExecuteSessionPreflightDataTableAsync(cacheKey As String, sql As String, preflightSql As String,
                                                          preflightExceptionFactory As Func(Of IReadOnlyList(Of String), Exception),
                                                          parameters As IEnumerable(Of SqlParameter),
                                                          Optional commandTimeoutSeconds As Integer = 30,
                                                          Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        ' The checks run in a fixed order: a blank key throws first, even when the SQL is blank,
        ' then blank SQL returns an empty table, then a blank preflight throws.
        If preflightExceptionFactory Is Nothing Then Throw New ArgumentNullException(NameOf(preflightExceptionFactory))
        Dim safeKey = If(cacheKey, String.Empty).Trim()
        Dim safeSql = If(sql, String.Empty).Trim()
        Dim safePreflight = If(preflightSql, String.Empty).Trim()
        If safeKey = String.Empty Then Throw New ArgumentException("A session preflight cache key is required.", NameOf(cacheKey))
        If safeSql = String.Empty Then Return Task.FromResult(New DataTable())
        If safePreflight = String.Empty Then Throw New ArgumentException("Preflight SQL is required.", NameOf(preflightSql))
        EnsureReadOnlySql(safeSql)
        EnsureReadOnlySql(safePreflight)
        ' The scope is captured before the hop to the thread pool. If the connection changes
        ' during the read, the pass marker is published to a stale scope and dropped.
        Dim cacheScope = CaptureCacheReadScope()
        Return RunReadOffUi(Function(driverToken) ExecuteSessionPreflightDataTableCoreAsync(cacheScope, safeKey, safeSql, safePreflight,
                                                                                            preflightExceptionFactory, parameters, commandTimeoutSeconds,
                                                                                            driverToken), cancellationToken)
    End Function

    ''' <summary>
    ''' Only a stored Boolean True counts as a passed preflight. A scalar result cached under the
    ''' same key, such as an integer from GetCachedScalar, does not.
    ''' </summary>
    Private Function IsSessionValidationReady(scope As CacheReadScope, cacheKey As String) As Boolean
        SyncLock SessionCacheLock
            Dim cachedValue As Object = Nothing
            Return IsCurrentCacheScope(scope) AndAlso
                   SessionScalarCache.TryGetValue(cacheKey, cachedValue) AndAlso TypeOf cachedValue Is Boolean AndAlso CBool(cachedValue)
        End SyncLock
    End Function

    ''' <summary>
    ''' Removes the marker only while the scope is still current. A stale scope's caches were
    ''' already cleared when the new scope was created.
    ''' </summary>
    Private Sub RemoveSessionValidation(scope As CacheReadScope, cacheKey As String)
        SyncLock SessionCacheLock
            If Not IsCurrentCacheScope(scope) Then Return
            SessionScalarCache.Remove(cacheKey)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Checks every error in the collection, not only the first, and matches either of the two
    ''' numbers. A null exception never matches.
    ''' </summary>
    Private Function IsSchemaShapeFailure(exception As SqlException) As Boolean
        If exception Is Nothing Then Return False
        For Each sqlError As SqlError In exception.Errors
            If sqlError.Number = 207 OrElse sqlError.Number = 208 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The caller name is resolved here, before the hop, because the stack inside the task no
    ''' longer contains the caller. RunReadOffUi then gives the core read its own inner token, not
    ''' the caller's.
    ''' </summary>
    Private Function ExecuteDataTableWithConnectionAsync(sql As String, commandTimeoutSeconds As Integer, connectionString As String,
                                                         cancellationToken As CancellationToken,
                                                         Optional validateConnectionAsync As Func(Of SqlConnection, CancellationToken, Task) = Nothing,
                                                         Optional parameters As IEnumerable(Of SqlParameter) = Nothing) As Task(Of DataTable)
        Dim perfCaller As String = Nothing
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then perfCaller = ResolveLoaderCallerName()
        ' The lambda receives RunReadOffUi's inner token, which is cancelled from the thread pool
        ' after the caller's token fires.
        Return RunReadOffUi(Function(driverToken) ExecuteDataTableCoreAsync(sql, commandTimeoutSeconds, connectionString, driverToken, validateConnectionAsync, parameters, perfCaller), cancellationToken)
    End Function

    Public Function ExecuteScalar(sql As String, Optional commandTimeoutSeconds As Integer = 30) As Object
        Return ExecuteScalarWithConnection(sql, commandTimeoutSeconds, GetConnectionString())
    End Function

    ''' <summary>
    ''' Scalar read without parameters. Blank SQL returns Nothing without connecting. ExecuteScalar
    ''' returns the first column of the first row: Nothing when there are no rows, and DBNull.Value
    ''' when that cell is NULL.
    ''' </summary>
    Private Function ExecuteScalarWithConnection(sql As String, commandTimeoutSeconds As Integer, connectionString As String) As Object
        Dim perfCaller As String = Nothing, perfWatch As Stopwatch = Nothing
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            perfWatch = Stopwatch.StartNew()
            perfCaller = ResolveLoaderCallerName()
        End If

        Dim safeSql = If(sql, String.Empty).Trim()
        If safeSql = String.Empty Then
            Return Nothing
        End If
        EnsureReadOnlySql(safeSql)

        Dim result As Object
        Using connection As New SqlConnection(connectionString)
            Using cmd As New SqlCommand(safeSql, connection)
                cmd.CommandType = CommandType.Text
                cmd.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                ' ExecuteScalar needs an open connection, unlike the adapter path, so the
                ' connection is opened here explicitly.
                connection.Open()
                result = cmd.ExecuteScalar()
            End Using
        End Using

        If perfWatch IsNot Nothing Then
            perfWatch.Stop()
            SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, CountResultRows(result), perfCaller)
        End If
        Return result
    End Function

    Public Function ExecuteScalarAsync(sql As String, Optional commandTimeoutSeconds As Integer = 30,
                                       Optional cancellationToken As CancellationToken = Nothing) As Task(Of Object)
        Return ExecuteScalarWithConnectionAsync(sql, commandTimeoutSeconds, GetConnectionString(), cancellationToken)
    End Function

    Public Function ExecuteDataSet(sqlQueries As String(), Optional commandTimeoutSeconds As Integer = 30) As DataSet
        Return ExecuteDataSetWithConnection(sqlQueries, commandTimeoutSeconds, GetConnectionString())
    End Function

    ''' <summary>Runs a whole batch of read statements in one round trip; optionally reports the server round-trip count.</summary>
    Friend Function ExecuteDataSetBatchWithConnection(sqlQueries As String(), commandTimeoutSeconds As Integer, connectionString As String,
                                                      Optional measureRoundTrips As Action(Of Long) = Nothing) As DataSet
        ' Synchronous one-round-trip batch, used by PrefetchCachedTables. The outer Finally writes
        ' the trace whether the batch succeeds or throws, always with a row count of 0.
        Dim perfCaller As String = Nothing, perfWatch As Stopwatch = Nothing
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            perfWatch = Stopwatch.StartNew()
            perfCaller = ResolveLoaderCallerName()
        End If
        Try
            ' A negative timeout is rejected and 0 passes through unchanged, meaning no time
            ' limit. A null or empty array returns an empty DataSet before any connection is
            ' opened.
            If commandTimeoutSeconds < 0 Then Throw New ArgumentOutOfRangeException(NameOf(commandTimeoutSeconds))
            Dim results As New DataSet()
            If sqlQueries Is Nothing OrElse sqlQueries.Length = 0 Then Return results
            ' Copy the caller's statements; the whole batch passes the read-only
            ' check before it runs in one round trip.
            Dim batchSql = DirectCast(sqlQueries.Clone(), String())
            Try
                For Each safeSql As String In batchSql
                    ' A blank entry throws instead of being skipped. It would add no result set,
                    ' so the count check below would fail, and every later table would lose its
                    ' match with its statement.
                    If String.IsNullOrWhiteSpace(safeSql) Then
                        Throw New ArgumentException("A batched read requires a SELECT per result.", NameOf(sqlQueries))
                    End If
                    EnsureReadOnlySql(safeSql)
                Next
                Using connection As New SqlConnection(connectionString)
                    connection.Open()
                    ' Statistics are enabled only when round trips are measured.
                    If measureRoundTrips IsNot Nothing Then connection.StatisticsEnabled = True
                    ' The separator puts the semicolon on its own line. Example: {"SELECT 1",
                    ' "SELECT 2"} becomes "SELECT 1", CR LF, ";", CR LF, "SELECT 2".
                    Using command As New SqlCommand(String.Join(vbCrLf & ";" & vbCrLf, batchSql), connection)
                        command.CommandTimeout = commandTimeoutSeconds
                        Using adapter As New SqlDataAdapter(command)
                            adapter.Fill(results)
                        End Using
                    End Using
                    ' The ServerRoundtrips entry is read from the statistics while the connection
                    ' is still open, converted to Long and passed to the callback.
                    If measureRoundTrips IsNot Nothing Then measureRoundTrips(CLng(connection.RetrieveStatistics()("ServerRoundtrips")))
                End Using
                ' Each statement must give exactly one table. A statement that returns no result
                ' set, or several, would shift positions, so the whole set is rejected.
                If results.Tables.Count <> batchSql.Length Then
                    Throw New InvalidOperationException("Unexpected balance definition result count.")
                End If
                Return results
            Catch
                ' The partly filled DataSet is disposed before the exception is rethrown. The
                ' Finally above still writes the trace.
                results.Dispose()
                Throw
            End Try
        Finally
            If perfWatch IsNot Nothing Then
                perfWatch.Stop()
                SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, 0, perfCaller)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works in two passes. The first checks every non-blank statement before any connection opens,
    ''' so a bad later statement stops the read before an earlier one runs. The second runs each
    ''' statement as its own command on one open connection.
    ''' </summary>
    Private Function ExecuteDataSetWithConnection(sqlQueries As String(), commandTimeoutSeconds As Integer, connectionString As String) As DataSet
        Dim perfCaller As String = Nothing, perfWatch As Stopwatch = Nothing
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            perfWatch = Stopwatch.StartNew()
            perfCaller = ResolveLoaderCallerName()
        End If

        Dim results As New DataSet()
        If sqlQueries Is Nothing OrElse sqlQueries.Length = 0 Then
            Return results
        End If

        ' Blank or null entries are skipped here and become empty tables in the second pass, so
        ' the output keeps one table per input position.
        For Each sqlQuery In sqlQueries
            Dim safeSql = If(sqlQuery, String.Empty).Trim()
            If safeSql = String.Empty Then
                Continue For
            End If
            EnsureReadOnlySql(safeSql)
        Next

        Using connection As New SqlConnection(connectionString)
            connection.Open()

            ' Example: {"SELECT 1", "", "SELECT 2"} gives three tables, with the middle one empty
            ' and created without a server call.
            For Each sqlQuery In sqlQueries
                Dim safeSql = If(sqlQuery, String.Empty).Trim()
                Dim table = New DataTable()
                If safeSql <> String.Empty Then
                    Using cmd As New SqlCommand(safeSql, connection)
                        cmd.CommandType = CommandType.Text
                        cmd.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                        Using adapter As New SqlDataAdapter(cmd)
                            adapter.Fill(table)
                        End Using
                    End Using
                End If
                ' Tables are added in input order with default names. Callers must index them by
                ' position.
                results.Tables.Add(table)
            Next
        End Using

        If perfWatch IsNot Nothing Then
            perfWatch.Stop()
            SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, CountResultRows(results), perfCaller)
        End If
        Return results
    End Function

    Public Function ExecuteDataSetAsync(sqlQueries As String(), Optional commandTimeoutSeconds As Integer = 30,
                                        Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataSet)
        Return ExecuteDataSetWithConnectionAsync(sqlQueries, Nothing, commandTimeoutSeconds, GetConnectionString(), cancellationToken)
    End Function

    Public Function ExecuteDataSetAsync(sqlQueries As String(), parameters As IEnumerable(Of SqlParameter),
                                       Optional commandTimeoutSeconds As Integer = 30,
                                       Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataSet)
        Return ExecuteDataSetWithConnectionAsync(sqlQueries, parameters, commandTimeoutSeconds, GetConnectionString(), cancellationToken)
    End Function

    ''' <summary>Reads from the business connection without the display-source rewrite.</summary>
    Friend Function ExecuteBusinessDataSetAsync(sqlQueries As String(),
                                                Optional commandTimeoutSeconds As Integer = 30,
                                                Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataSet)
        ' Uses BusinessConnectionString, the session connection string as configured, rather than
        ' the string mapped through DisplaySource.
        Return ExecuteDataSetWithConnectionAsync(sqlQueries, Nothing, commandTimeoutSeconds, BusinessConnectionString(), cancellationToken)
    End Function

    ''' <summary>Reads one table from the business connection without the display-source rewrite.</summary>
    Friend Function ExecuteBusinessDataTableAsync(sql As String,
                                                  Optional commandTimeoutSeconds As Integer = 30,
                                                  Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Return ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, BusinessConnectionString(), cancellationToken)
    End Function

    ''' <summary>Reads one parameterized table from the business connection without the display-source rewrite.</summary>
    Friend Function ExecuteBusinessDataTableAsync(sql As String,
                                                  parameters As IEnumerable(Of SqlParameter),
                                                  Optional commandTimeoutSeconds As Integer = 30,
                                                  Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Return ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, BusinessConnectionString(), cancellationToken,
                                                 Nothing, parameters)
    End Function

    ''' <summary>
    ''' Performs the same checks as GetConnectionString and returns the trimmed string without the
    ''' DisplaySource mapping.
    ''' </summary>
    Private Function BusinessConnectionString() As String
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then
            Throw New InvalidOperationException("SQL connection is not initialized.")
        End If
        Dim connectionString = If(OBJ.SQLconn.ConnectionString, String.Empty).Trim()
        If connectionString = String.Empty Then
            Throw New InvalidOperationException("SQL connection string is empty.")
        End If
        Return connectionString
    End Function

    ''' <summary>
    ''' useSingleBatch chooses between one command for all statements and one command per statement.
    ''' Both go through ExecuteDataSetRetryAsync, which tries once more after a transient failure.
    ''' </summary>
    Private Function ExecuteDataSetWithConnectionAsync(sqlQueries As String(), parameters As IEnumerable(Of SqlParameter),
                                                      commandTimeoutSeconds As Integer, connectionString As String,
                                                      cancellationToken As CancellationToken,
                                                      Optional useSingleBatch As Boolean = False) As Task(Of DataSet)
        Dim perfCaller As String = Nothing
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then perfCaller = ResolveLoaderCallerName()
        Return RunReadOffUi(Function(driverToken) ExecuteDataSetRetryAsync(sqlQueries, parameters, commandTimeoutSeconds, connectionString, driverToken, useSingleBatch, perfCaller), cancellationToken)
    End Function

    ''' <summary>
    ''' Executes multiple read-only selects in a single SqlCommand round trip, separated by semicolons, and returns the
    ''' per-query result tables in order.
    ''' </summary>
    Public Function ExecuteDataSetBatchAsync(sqlQueries As String(), Optional commandTimeoutSeconds As Integer = 30,
                                             Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataSet)
        Return ExecuteDataSetWithConnectionAsync(If(sqlQueries Is Nothing, New String() {}, DirectCast(sqlQueries.Clone(), String())),
                                                Nothing, commandTimeoutSeconds, GetConnectionString(), cancellationToken,
                                                    useSingleBatch:=True)
    End Function

    ''' <summary>Executes a parameterized read-only batch in a single round trip.</summary>
    Friend Function ExecuteParameterizedDataSetBatchAsync(sqlQueries As String(), parameters As IEnumerable(Of SqlParameter),
                                                         Optional commandTimeoutSeconds As Integer = 30,
                                                         Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataSet)
        Return ExecuteDataSetWithConnectionAsync(If(sqlQueries Is Nothing, New String() {}, DirectCast(sqlQueries.Clone(), String())),
                                                parameters, commandTimeoutSeconds, GetConnectionString(), cancellationToken,
                                                useSingleBatch:=True)
    End Function

    ''' <summary>
    ''' Reads an account list or account balance table through the classified cost scope; a column outside the allowed
    ''' set is rejected.
    ''' </summary>
    Friend Function ReadClassifiedAccountBalanceTable(sql As String, companyConnection As String,
                                                      accountList As Boolean) As DataTable
        ' The text is checked as given, without trimming, so leading comments or semicolons are
        ' skipped by the first-word scan.
        EnsureReadOnlySql(sql)

        ' The permitted column names depend on accountList and compare case-insensitively, so
        ' "treeid" also matches TreeID.
        Dim allowedColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If accountList Then
            allowedColumns.UnionWith(New String() {
                "TreeID", "TreeNum", "TreeName", "TreeParentName", "TreeMelsavel", "CurrName", "MobileNo", "TreeNote"})
        Else
            allowedColumns.UnionWith(New String() {
                "AccountID", "SumMelsavel", "SumMaAll", "SumDaAll", "SumMaToDate", "SumMaNow", "SumDaToDate", "SumDaNow"})
        End If

        Dim dt As New DataTable()
        Try
            Using connection As New SqlConnection(companyConnection)
                connection.Open()
                ' The classified cost scope is entered on this connection before the command is
                ' created. Its Using ends before the connection closes.
                Using SilaClassifiedCostReadScope.Enter(connection, Nothing, True)
                    Using command = New SqlCommand(sql, connection)
                        Using reader = command.ExecuteReader()
                            ' Column names come from the reader's schema before any row is loaded.
                            ' One column outside the set, for example a document number, throws
                            ' before any data reaches the table.
                            For i = 0 To reader.FieldCount - 1
                                If Not allowedColumns.Contains(reader.GetName(i)) Then
                                    Throw New InvalidOperationException("تقرير الأرصدة لا يقبل تفاصيل المستندات.")
                                End If
                            Next
                            dt.Load(reader)
                            ' An account list must include a TreeMelsavel column. It is made writable
                            ' after loading.
                            If accountList Then dt.Columns("TreeMelsavel").ReadOnly = False
                        End Using
                    End Using
                End Using
            End Using

            Return dt
        Catch
            ' The table is disposed on any failure, including the column check and a missing
            ' TreeMelsavel column, and the exception is rethrown.
            dt.Dispose()
            Throw
        End Try
    End Function

    Friend Function ExecuteAccountingTotalsBatchAsync(sqlQueries As String(),
                                                      Optional commandTimeoutSeconds As Integer = 30,
                                                      Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataSet)
        ' Unrestricted sessions use the ordinary batch path with no column filter. Only restricted
        ' sessions take the classified scope and the allowlist below.
        If Not SilaDocumentClassification.IsRestrictedSession() Then
            Return ExecuteDataSetBatchAsync(sqlQueries, commandTimeoutSeconds, cancellationToken)
        End If

        ' The array is copied so the caller cannot change it while the task runs. Entries are not
        ' trimmed or blank-checked here; each must simply start with SELECT or WITH.
        Dim classifiedSql = DirectCast(sqlQueries.Clone(), String())
        For Each sql As String In classifiedSql
            EnsureReadOnlySql(sql)
        Next
        ' Resolved on the calling thread, so the task reads from the connection that was current
        ' when the call was made.
        Dim sourceConnection = GetConnectionString()
        Return Task.Run(Function()
                            Dim totalsSet As New DataSet()
                            cancellationToken.ThrowIfCancellationRequested()

                            Using connection As New SqlConnection(sourceConnection)
                                connection.Open()
                                Using SilaClassifiedCostReadScope.Enter(connection, Nothing, True)
                                    ' All statements run as one command inside the classified
                                    ' scope, separated as in the other batch methods, with the
                                    ' one-second timeout floor.
                                    Using command = New SqlCommand(String.Join(vbCrLf & ";" & vbCrLf, classifiedSql), connection)
                                        command.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                                        Using linked = cancellationToken.Register(Sub() CancelCommand(command))
                                            Using adapter As New SqlDataAdapter(command)
                                                adapter.Fill(totalsSet)
                                            End Using
                                        End Using
                                    End Using
                                End Using
                            End Using

                            ' Checked in order: cancellation, then one table per statement, then
                            ' column names. Example: a table with HasMovement and __Number_Debit
                            ' passes, while one with AccountID fails the allowlist.
                            cancellationToken.ThrowIfCancellationRequested()
                            If totalsSet.Tables.Count <> classifiedSql.Length Then
                                Throw New InvalidOperationException("عدد مجاميع التقرير غير متطابق.")
                            End If

                            ' A totals batch may expose only reduced keys and grouped values.
                            Dim allowedTotalColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
                                "HasMovement", "TreeMelsavel", "__Number_TreeMelsavel", "CurrName", "CurrMelsavel",
                                "__Number_Debit", "__Number_Credit"}
                            ' Every column of every table is checked, including tables that
                            ' returned no rows.
                            For Each table As DataTable In totalsSet.Tables
                                For Each column As DataColumn In table.Columns
                                    If Not allowedTotalColumns.Contains(column.ColumnName) Then
                                        totalsSet.Dispose()
                                        Throw New InvalidOperationException("قراءة المجاميع لا تقبل تفاصيل المستندات.")
                                    End If
                                Next
                            Next

                            Return totalsSet
                        End Function, cancellationToken)
    End Function

    ''' <summary>
    ''' A failure counts as transient when its Number is one of the listed values, or when its
    ''' message contains one of three fragments in any letter case. ExecuteDataSetRetryAsync retries
    ''' once on such a failure.
    ''' </summary>
    Private Function IsTransientReadFailure(exception As SqlException) As Boolean
        If exception Is Nothing Then Return False
        Select Case exception.Number
            Case 0, 64, 233, 10053, 10054, 10060
                Return True
        End Select
        ' The message test also catches failures whose Number is not in the list but whose text
        ' reports a broken connection.
        Dim safeMessage = If(exception.Message, String.Empty)
        Return safeMessage.IndexOf("severe error", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
            safeMessage.IndexOf("transport-level error", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
            safeMessage.IndexOf("connection was forcibly closed", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' On a miss the table is loaded synchronously with the scope's own connection string, so the
    ''' load uses the same string the scope was built for.
    ''' </summary>
    Public Function GetCachedDataTable(cacheKey As String, sql As String, Optional commandTimeoutSeconds As Integer = 30) As DataTable
        Dim cacheScope = CaptureCacheReadScope()
        Return GetCachedTableCore(cacheScope, cacheKey, Function() ExecuteDataTableWithConnection(sql, commandTimeoutSeconds, cacheScope.ConnectionString))
    End Function

    ''' <summary>
    ''' The load is started with CancellationToken.None, so one caller cancelling does not stop a
    ''' load that other callers may share. Each caller's token only ends its own wait.
    ''' </summary>
    Public Function GetCachedDataTableAsync(cacheKey As String, sql As String, Optional commandTimeoutSeconds As Integer = 30,
                                           Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        cancellationToken.ThrowIfCancellationRequested()
        Dim cacheScope = CaptureCacheReadScope()
        Return GetCachedTableCoreAsync(cacheScope, cacheKey,
                                       Function() ExecuteDataTableWithConnectionAsync(sql, commandTimeoutSeconds, cacheScope.ConnectionString,
                                                                                     CancellationToken.None),
                                       cancellationToken)
    End Function

    ''' <summary>
    ''' The scalar is read against the scope's string and cached only if the scope is still current
    ''' when the read finishes.
    ''' </summary>
    Public Function GetCachedScalar(cacheKey As String, sql As String, Optional commandTimeoutSeconds As Integer = 30) As Object
        Dim cacheScope = CaptureCacheReadScope()
        Return GetCachedScalarCore(cacheScope, cacheKey, Function() ExecuteScalarWithConnection(sql, commandTimeoutSeconds, cacheScope.ConnectionString))
    End Function

    Public Function GetCachedScalarAsync(cacheKey As String, sql As String, Optional commandTimeoutSeconds As Integer = 30,
                                        Optional cancellationToken As CancellationToken = Nothing) As Task(Of Object)
        cancellationToken.ThrowIfCancellationRequested()
        Dim cacheScope = CaptureCacheReadScope()
        ' Unlike the table version, the load here receives the caller's token, because scalar
        ' loads are not shared between callers.
        Return GetCachedScalarCoreAsync(cacheScope, cacheKey,
                                        Function() ExecuteScalarWithConnectionAsync(sql, commandTimeoutSeconds, cacheScope.ConnectionString, cancellationToken),
                                        cancellationToken)
    End Function

    ''' <summary>
    ''' A hit returns a copy. A miss runs the load outside the lock, so a slow read does not block
    ''' other cache users. Two concurrent misses on one key both load, and the later publish
    ''' overwrites the earlier. A blank key is never cached.
    ''' </summary>
    Friend Function GetCachedTableCore(scope As CacheReadScope, cacheKey As String, load As Func(Of DataTable)) As DataTable
        Dim key = If(cacheKey, String.Empty).Trim()

        SyncLock SessionCacheLock
            Dim cached As DataTable = Nothing
            If key <> String.Empty AndAlso IsCurrentCacheScope(scope) AndAlso SessionCache.TryGetValue(key, cached) Then
                Return cached.Copy()
            End If
        End SyncLock

        ' The caller gets the loaded table itself, while PublishTable stores a separate copy.
        Dim loaded = load()
        PublishTable(scope, key, loaded)
        Return loaded
    End Function

    ''' <summary>
    ''' Best-effort batch warm-up. Entries with a blank key or blank SQL are dropped, as are keys
    ''' already cached, and a repeated key keeps its first SQL. Any exception is swallowed. Example:
    ''' (A, sql1), (B, ""), (A, sql2), (C, sql3) with C cached leaves only A pending, so nothing is
    ''' read.
    ''' </summary>
    Public Sub PrefetchCachedTables(entries As IEnumerable(Of KeyValuePair(Of String, String)), Optional commandTimeoutSeconds As Integer = 30)
        Try
            If entries Is Nothing Then Return
            Dim cacheScope = CaptureCacheReadScope()
            Dim pending As New List(Of KeyValuePair(Of String, String))()
            SyncLock SessionCacheLock
                For Each entry In entries
                    Dim key = If(entry.Key, String.Empty).Trim()
                    If key = String.Empty OrElse String.IsNullOrWhiteSpace(entry.Value) Then Continue For
                    ' The scope check sits beside the lookup. If the scope went stale after
                    ' capture, every key stays pending, and PublishTable will drop the results
                    ' anyway.
                    If IsCurrentCacheScope(cacheScope) AndAlso SessionCache.ContainsKey(key) Then Continue For
                    ' A linear search keeps the first SQL for a duplicate key. A dictionary would
                    ' not preserve the order that ties each key to its batch position.
                    If pending.Any(Function(item) String.Equals(item.Key, key, StringComparison.Ordinal)) Then Continue For
                    pending.Add(New KeyValuePair(Of String, String)(key, entry.Value))
                Next
            End SyncLock
            ' Fewer than two pending tables is not worth a batch. A single missing table is left
            ' for an on-demand load.
            If pending.Count < 2 Then Return

            ' Prefetch is best-effort; the pending statements are read in one batched round trip.
            Using loaded = ExecuteDataSetBatchWithConnection(pending.Select(Function(item) item.Value).ToArray(), commandTimeoutSeconds, cacheScope.ConnectionString)
                For index = 0 To pending.Count - 1
                    PublishTable(cacheScope, pending(index).Key, loaded.Tables(index))
                Next
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stores a copy, with Nothing stored as a new empty table, only for a non-blank key and a
    ''' current scope. It then drops the key's pending load, so later async callers hit the cache
    ''' rather than the finished task.
    ''' </summary>
    Private Sub PublishTable(scope As CacheReadScope, key As String, loaded As DataTable)
        SyncLock SessionCacheLock
            If key <> String.Empty AndAlso IsCurrentCacheScope(scope) Then
                SessionCache(key) = If(loaded, New DataTable()).Copy()
                scope.PendingTables.Remove(key)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Scalars are stored and returned as they are, without copying. A cached Nothing still counts
    ''' as a hit, because TryGetValue succeeds.
    ''' </summary>
    Friend Function GetCachedScalarCore(scope As CacheReadScope, cacheKey As String, load As Func(Of Object)) As Object
        Dim key = If(cacheKey, String.Empty).Trim()

        SyncLock SessionCacheLock
            Dim cached As Object = Nothing
            If key <> String.Empty AndAlso IsCurrentCacheScope(scope) AndAlso SessionScalarCache.TryGetValue(key, cached) Then
                Return cached
            End If
        End SyncLock

        Dim loaded = load()
        PublishScalar(scope, key, loaded)
        Return loaded
    End Function

    ''' <summary>
    ''' Same rule as PublishTable: a blank key or a stale scope leaves the cache untouched.
    ''' </summary>
    Private Sub PublishScalar(scope As CacheReadScope, key As String, loaded As Object)
        SyncLock SessionCacheLock
            If key <> String.Empty AndAlso IsCurrentCacheScope(scope) Then
                SessionScalarCache(key) = loaded
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' The caller name is resolved before the hop to the thread pool, for the same reason as in the
    ''' table version.
    ''' </summary>
    Private Function ExecuteScalarWithConnectionAsync(sql As String, commandTimeoutSeconds As Integer, connectionString As String,
                                                     cancellationToken As CancellationToken) As Task(Of Object)
        Dim perfCaller As String = Nothing
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then perfCaller = ResolveLoaderCallerName()
        Return RunReadOffUi(Function(driverToken) ExecuteScalarCoreAsync(sql, commandTimeoutSeconds, connectionString, driverToken, perfCaller), cancellationToken)
    End Function

    ''' <summary>
    ''' Runs the read on the thread pool with its own token source. The caller's cancellation is
    ''' forwarded by queuing Cancel to the thread pool. CancellationTokenSource.Cancel runs the
    ''' inner registrations, including SqlCommand.Cancel, synchronously, so queuing keeps that work
    ''' off the thread that cancelled the caller's token.
    ''' </summary>
    Friend Function RunReadOffUi(Of T)(read As Func(Of CancellationToken, Task(Of T)), token As CancellationToken) As Task(Of T)
        Dim perfWatch As Stopwatch = Nothing
        Dim perfCaller As String = Nothing
        If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            perfWatch = Stopwatch.StartNew()
            perfCaller = ResolveLoaderCallerName()
        End If
        Return Task.Run(Of T)(
            Async Function()
                Using readCancellation As New CancellationTokenSource()
                    ' The caller's cancellation is forwarded to the read from the thread pool.
                    Using cancelRegistration = token.Register(
                        Sub()
                            ' The queued item can run after the read has finished and
                            ' readCancellation has been disposed. That case ends in the
                            ' ObjectDisposedException branch.
                            ThreadPool.QueueUserWorkItem(
                                Sub(state)
                                    Dim cancelWatch = Stopwatch.StartNew()
                                    Try
                                        readCancellation.Cancel()
                                        Return
                                    Catch ex As ObjectDisposedException
                                        ' A disposed source means the read has already finished,
                                        ' so there is nothing to cancel.
                                        Return
                                    Catch ex As Exception
                                        Trace.WriteLine("Read cancellation failed: " & ex.GetType().Name)
                                        Return
                                    Finally
                                        Try
                                            ' The event is raised in the Finally, so it fires
                                            ' after a successful cancel, a disposed source or a
                                            ' logged failure alike. Exceptions from handlers are
                                            ' swallowed.
                                            RaiseEvent BackgroundCancellationCompleted(cancelWatch.ElapsedMilliseconds)
                                        Catch
                                        End Try
                                    End Try
                                End Sub)
                        End Sub)
                        ' A token already cancelled is detected here, before the read starts.
                        token.ThrowIfCancellationRequested()
                        Dim result As T = Await read(readCancellation.Token).ConfigureAwait(False)
                        ' Checked again after the read, so a result that arrives after the caller
                        ' cancelled is thrown away and the caller sees cancellation instead.
                        token.ThrowIfCancellationRequested()
                        If perfWatch IsNot Nothing Then
                            perfWatch.Stop()
                            ' The time includes queueing and cancellation setup, because the watch
                            ' started before Task.Run.
                            SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, CountResultRows(result), perfCaller)
                        End If
                        Return result
                    End Using
                End Using
            End Function, token)
    End Function

    ''' <summary>
    ''' Removes only the table entry for the key, in whatever scope is current. Scalar entries and
    ''' any pending async load for the key are left alone.
    ''' </summary>
    Public Sub InvalidateCachedKey(cacheKey As String)
        Dim key = If(cacheKey, String.Empty).Trim()
        If key = String.Empty Then Return

        SyncLock SessionCacheLock
            SessionCache.Remove(key)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Setting the scope to Nothing makes every captured scope stale, so in-flight loads cannot
    ''' publish. The next CaptureCacheReadScope creates a new scope even if the string has not
    ''' changed.
    ''' </summary>
    Public Sub ClearSessionCache()
        SyncLock SessionCacheLock
            CurrentCacheScope = Nothing
            SessionCache.Clear()
            SessionScalarCache.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Throws when OBJ or its SQLconn is missing or the string is blank. It is read on every call,
    ''' so a connection change is picked up by the next read.
    ''' </summary>
    Private Function GetConnectionString() As String
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then
            Throw New InvalidOperationException("SQL connection is not initialized.")
        End If
        Dim connectionString = If(OBJ.SQLconn.ConnectionString, String.Empty).Trim()
        If connectionString = String.Empty Then
            Throw New InvalidOperationException("SQL connection string is empty.")
        End If
        ' Company reads go through the display source of the document classification.
        Return VelratoDocumentClassificationRuntime.DisplaySource(connectionString)
    End Function

    ''' <summary>
    ''' Exceptions from Cancel are swallowed. This runs inside token callbacks, where an exception
    ''' would otherwise reach the code that cancelled the token.
    ''' </summary>
    Private Sub CancelCommand(command As SqlCommand)
        If command Is Nothing Then Return

        Try
            command.Cancel()
        Catch
        End Try
    End Sub

    ''' <summary>Clones read-only parameters into a command so callers cannot share executed command objects.</summary>
    Private Sub AddClonedParameters(command As SqlCommand, parameters As IEnumerable(Of SqlParameter))
        ' A null command or parameter list does nothing. Null entries and entries without a name
        ' are skipped silently, and every other entry is cloned through ICloneable.
        If command Is Nothing OrElse parameters Is Nothing Then Return
        For Each parameter In parameters
            If parameter Is Nothing OrElse String.IsNullOrWhiteSpace(parameter.ParameterName) Then Continue For
            Dim commandParameter = DirectCast(DirectCast(parameter, ICloneable).Clone(), SqlParameter)
            command.Parameters.Add(commandParameter)
        Next
    End Sub

    ''' <summary>
    ''' Only the first word after leading whitespace, semicolons and comments is examined, in any
    ''' letter case. Example: "-- note" on one line and "with x as (...)" on the next passes, while
    ''' "EXEC p" or a blank text throws.
    ''' </summary>
    Private Sub EnsureReadOnlySql(sql As String)
        Dim firstToken = GetFirstSqlToken(sql)
        If Not String.Equals(firstToken, "SELECT", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(firstToken, "WITH", StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("Only read-only SELECT queries can be loaded in the background.")
        End If
    End Sub

    Private Function GetFirstSqlToken(sql As String) As String
        Dim text = If(sql, String.Empty).TrimStart()

        While True
            ' Several semicolons in a row are skipped one per loop pass.
            If text.StartsWith(";", StringComparison.Ordinal) Then
                text = text.Substring(1).TrimStart()
                Continue While
            End If
            If text.StartsWith("--", StringComparison.Ordinal) Then
                ' A line comment ends at the first CR or LF. If there is no line break, the
                ' comment covers the rest of the text and there is no first word.
                Dim lineBreak = text.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf})
                If lineBreak < 0 Then Return String.Empty
                text = text.Substring(lineBreak + 1).TrimStart()
                Continue While
            End If
            If text.StartsWith("/*", StringComparison.Ordinal) Then
                Dim closeComment = text.IndexOf("*/", StringComparison.Ordinal)
                ' An unclosed block comment leaves no first word, so EnsureReadOnlySql rejects the
                ' text.
                If closeComment < 0 Then Return String.Empty
                text = text.Substring(closeComment + 2).TrimStart()
                Continue While
            End If
            Exit While
        End While

        If text = String.Empty Then Return String.Empty

        Dim index = 0
        ' Only letters count. "SELECT1" gives "SELECT", and text starting with "[" or a digit
        ' gives an empty string.
        While index < text.Length AndAlso Char.IsLetter(text(index))
            index += 1
        End While
        If index = 0 Then Return String.Empty
        Return text.Substring(0, index)
    End Function

    ''' <summary>
    ''' Skips its own frame, every frame of this module, and frames whose type name contains "$". It
    ''' returns "Type.Method" for the first remaining frame, or an empty string when none is found
    ''' or the stack walk fails.
    ''' </summary>
    Private Function ResolveLoaderCallerName() As String
        Try
            Dim frames = New StackTrace(1, False).GetFrames()
            If frames Is Nothing Then Return ""
            For Each frame In frames
                Dim method = frame.GetMethod()
                If method Is Nothing Then Continue For
                Dim declaringType = method.DeclaringType
                If declaringType Is Nothing Then Continue For
                If String.Equals(declaringType.Name, "VelratoReadOnlyDataLoader", StringComparison.Ordinal) Then Continue For
                ' Types whose names contain "$" are skipped, so the frame reported belongs to a
                ' type with an ordinary name.
                If declaringType.Name.IndexOf("$"c) >= 0 Then Continue For
                Return declaringType.Name & "." & method.Name
            Next
        Catch
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' A DataTable counts its rows and a DataSet sums the rows of all its tables. Any other
    ''' non-null value counts as one row, so DBNull.Value from a scalar read counts 1.
    ''' </summary>
    Private Function CountResultRows(result As Object) As Long
        Dim resultTable = TryCast(result, DataTable)
        If resultTable IsNot Nothing Then Return resultTable.Rows.Count
        Dim resultSet = TryCast(result, DataSet)
        If resultSet IsNot Nothing Then
            Dim rows As Long = 0
            For Each table As DataTable In resultSet.Tables
                rows += table.Rows.Count
            Next
            Return rows
        End If
        ' Nothing counts as 0 rows, for example an empty SQL string or a scalar query that matched
        ' no row.
        Return If(result Is Nothing, 0, 1)
    End Function

    ''' <summary>Read scope captured for one connection string; a changed connection string starts a new scope.</summary>
    Friend NotInheritable Class CacheReadScope
        ''' <summary>
        ''' Fixed when the scope is created. Cached reads connect with this string, and
        ''' IsCurrentCacheScope compares it with the live one.
        ''' </summary>
        Friend ReadOnly ConnectionString As String
        ''' <summary>
        ''' In-flight async table loads for this scope, one per key. Lazy with
        ''' ExecutionAndPublication makes concurrent callers share one task. Entries leave when the
        ''' result is published or the load fails.
        ''' </summary>
        Friend ReadOnly PendingTables As New Dictionary(Of String, Lazy(Of Task(Of DataTable)))(StringComparer.Ordinal)
        Friend Sub New(value As String)
            ConnectionString = value
        End Sub
    End Class

    ''' <summary>
    ''' If the key is marked as passed, the query runs directly. A failure matching
    ''' IsSchemaShapeFailure, while the token is not cancelled, removes the marker and falls through
    ''' to the full preflight. Other errors propagate. The marker is stored only after the preflight
    ''' succeeds.
    ''' </summary>
    Private Async Function ExecuteSessionPreflightDataTableCoreAsync(scope As CacheReadScope, cacheKey As String, sql As String, preflightSql As String,
                                                                     preflightExceptionFactory As Func(Of IReadOnlyList(Of String), Exception),
                                                                     parameters As IEnumerable(Of SqlParameter),
                                                                     commandTimeoutSeconds As Integer,
                                                                     cancellationToken As CancellationToken) As Task(Of DataTable)
        If IsSessionValidationReady(scope, cacheKey) Then
            Try
                ' This direct run skips the guard and passes no perfCaller, so it writes no
                ' slow-SQL trace of its own.
                Return Await ExecuteDataTableCoreAsync(sql, commandTimeoutSeconds, scope.ConnectionString, cancellationToken, Nothing, parameters, Nothing)
            Catch ex As SqlException When Not cancellationToken.IsCancellationRequested AndAlso IsSchemaShapeFailure(ex)
                RemoveSessionValidation(scope, cacheKey)
            End Try
        End If
        ' A guard that finds names throws the factory's exception from inside the core method, so
        ' the marker below is not stored.
        Dim validated = Await ExecutePreflightDataTableCoreAsync(sql, preflightSql, preflightExceptionFactory, parameters, commandTimeoutSeconds,
                                                                 scope.ConnectionString, cancellationToken)
        ' Checked before publishing, so a read cancelled at the last moment does not mark the key
        ' as passed.
        cancellationToken.ThrowIfCancellationRequested()
        PublishScalar(scope, cacheKey, True)
        Return validated
    End Function

    Private Async Function ExecutePreflightDataTableCoreAsync(sql As String, preflightSql As String,
                                                              preflightExceptionFactory As Func(Of IReadOnlyList(Of String), Exception),
                                                              parameters As IEnumerable(Of SqlParameter),
                                                              commandTimeoutSeconds As Integer,
                                                              connectionString As String,
                                                              cancellationToken As CancellationToken) As Task(Of DataTable)
        ' Example with the guard "SELECT name FROM x": the batch declares the table variable, runs
        ' "INSERT INTO @VelratoReadPreflight(ObjectName) SELECT name FROM x", selects the names in
        ' order, and runs the real query inside IF NOT EXISTS ... BEGIN ... END. The primary key
        ' means the guard must return distinct names.
        Dim batchSql = "DECLARE @VelratoReadPreflight TABLE(ObjectName nvarchar(128) NOT NULL PRIMARY KEY); " &
            PlacePreflightInsert(preflightSql, "INSERT INTO @VelratoReadPreflight(ObjectName) ") & "; SELECT ObjectName FROM @VelratoReadPreflight ORDER BY ObjectName; IF NOT EXISTS(SELECT 1 FROM @VelratoReadPreflight) BEGIN " &
            sql & " END"
        Using connection As New SqlConnection(connectionString)
            Await connection.OpenAsync(cancellationToken)
            Using command As New SqlCommand(batchSql, connection)
                command.CommandType = CommandType.Text
                command.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                AddClonedParameters(command, parameters)
                Using cancelRegistration = cancellationToken.Register(Sub() CancelCommand(command))
                    ' The DECLARE and the INSERT produce no result sets, so the first result the
                    ' reader sees is the sorted name list. SequentialAccess streams the columns in
                    ' order.
                    Using reader = Await command.ExecuteReaderAsync(CommandBehavior.SequentialAccess, cancellationToken)
                        Dim failedObjects As New List(Of String)()
                        While Await reader.ReadAsync(cancellationToken)
                            failedObjects.Add(Convert.ToString(reader(0)))
                        End While
                        cancellationToken.ThrowIfCancellationRequested()
                        ' If any name came back, the real query was skipped on the server. The
                        ' factory builds the exception from the collected names, and it is thrown
                        ' here.
                        If failedObjects.Count > 0 Then
                            Throw preflightExceptionFactory.Invoke(failedObjects)
                        End If
                        ' No second result set means the real query produced none, and the caller
                        ' then gets an empty table.
                        If Not Await reader.NextResultAsync(cancellationToken) Then
                            Return New DataTable()
                        End If
                        Dim table As New DataTable()
                        table.Load(reader)
                        cancellationToken.ThrowIfCancellationRequested()
                        Return table
                    End Using
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Puts the insert before the guard. A guard that starts with WITH keeps its table expressions
    ''' first, and the insert goes before its first top-level SELECT.
    ''' </summary>
    Private Function PlacePreflightInsert(preflightSql As String, insertSql As String) As String
        ' Only a guard whose first word is WITH is scanned. A guard that starts with SELECT gets
        ' the insert prepended, because the INSERT must come after the WITH clause.
        If String.Equals(GetFirstSqlToken(preflightSql), "WITH", StringComparison.OrdinalIgnoreCase) Then
            Dim isWordChar = Function(c As Char) Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c
            Dim depth = 0
            Dim index = 0
            While index >= 0 AndAlso index < preflightSql.Length
                Dim current = preflightSql(index)
                If current = "'"c OrElse current = """"c OrElse current = "["c Then
                    ' Jumps to the matching closing character: the same quote, or "]" for a
                    ' bracket. A doubled quote such as 'it''s' is handled because the second quote
                    ' opens a new, empty literal that closes at the next quote.
                    index = preflightSql.IndexOf(If(current = "["c, "]"c, current), index + 1)
                    If index < 0 Then Exit While
                ElseIf String.CompareOrdinal(preflightSql, index, "--", 0, 2) = 0 Then
                    ' The jump lands on the LF, and the increment at the end of the loop moves
                    ' past it. A comment with no LF ends the scan.
                    index = preflightSql.IndexOf(ControlChars.Lf, index)
                    If index < 0 Then Exit While
                ElseIf String.CompareOrdinal(preflightSql, index, "/*", 0, 2) = 0 Then
                    index = preflightSql.IndexOf("*/", index + 2, StringComparison.Ordinal)
                    If index < 0 Then Exit While
                    index += 1
                ElseIf current = "("c Then
                    depth += 1
                ElseIf current = ")"c Then
                    depth -= 1
                ElseIf depth = 0 AndAlso String.Compare(preflightSql, index, "SELECT", 0, 6, StringComparison.OrdinalIgnoreCase) = 0 AndAlso
                       (index = 0 OrElse Not isWordChar(preflightSql(index - 1))) AndAlso
                       (index + 6 >= preflightSql.Length OrElse Not isWordChar(preflightSql(index + 6))) Then
                    ' Example: "WITH n AS (SELECT a FROM t) SELECT a FROM n". The inner SELECT is
                    ' at depth 1 and skipped, and the insert goes before the outer SELECT. "@",
                    ' "#", "$", "_", letters and digits count as word characters, so "xSELECT" or
                    ' "SELECT_1" never match.
                    Return preflightSql.Substring(0, index) & insertSql & preflightSql.Substring(index)
                End If
                index += 1
            End While
        End If
        Return insertSql & preflightSql
    End Function

    ''' <summary>
    ''' Core single-table read used by the async wrappers and the session preflight. Blank SQL
    ''' returns an empty table without connecting, and the text is checked for read-only again on
    ''' the worker thread.
    ''' </summary>
    Private Async Function ExecuteDataTableCoreAsync(sql As String, commandTimeoutSeconds As Integer, connectionString As String,
                                                     cancellationToken As CancellationToken,
                                                     Optional validateConnectionAsync As Func(Of SqlConnection, CancellationToken, Task) = Nothing,
                                                     Optional parameters As IEnumerable(Of SqlParameter) = Nothing,
                                                     Optional perfCaller As String = Nothing) As Task(Of DataTable)
        Dim perfWatch As Stopwatch = Nothing
        Dim safeSql = If(sql, String.Empty).Trim()
        If safeSql = String.Empty Then
            Return New DataTable()
        End If
        EnsureReadOnlySql(safeSql)

        Dim dt As DataTable
        Using connection As New SqlConnection(connectionString)
            Await connection.OpenAsync(cancellationToken)
            ' The validator runs on the open connection before the command exists. Cancellation is
            ' checked right after it, so a cancel during validation stops the query from starting.
            If validateConnectionAsync IsNot Nothing Then
                Await validateConnectionAsync(connection, cancellationToken)
                cancellationToken.ThrowIfCancellationRequested()
            End If
            Using command As New SqlCommand(safeSql, connection)
                command.CommandType = CommandType.Text
                command.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                AddClonedParameters(command, parameters)
                ' Besides the token passed to ExecuteReaderAsync, this registration calls Cancel
                ' on the command, so a long Load is interrupted too. The registration is disposed
                ' before the command.
                Using cancelRegistration = cancellationToken.Register(Sub() CancelCommand(command))
                    Using reader = Await command.ExecuteReaderAsync(CommandBehavior.SequentialAccess, cancellationToken)
                        Dim table As New DataTable()
                        table.Load(reader)
                        cancellationToken.ThrowIfCancellationRequested()
                        dt = table
                    End Using
                End Using
            End Using
        End Using

        If perfWatch IsNot Nothing Then
            perfWatch.Stop()
            SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, dt.Rows.Count, perfCaller)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' At most two attempts. The first transient SqlException while not cancelled waits 150 ms and
    ''' runs again. Any failure on the second attempt, and any other exception, propagates. Each
    ''' attempt opens a fresh connection inside the core method.
    ''' </summary>
    Private Async Function ExecuteDataSetRetryAsync(sqlQueries As String(), parameters As IEnumerable(Of SqlParameter),
                                                    commandTimeoutSeconds As Integer, connectionString As String,
                                                    cancellationToken As CancellationToken,
                                                    Optional useSingleBatch As Boolean = False,
                                                    Optional perfCaller As String = Nothing) As Task(Of DataSet)
        Dim attempt = 0
        Do
            Dim retryRead As Boolean = False
            Try
                If useSingleBatch Then
                    Return Await ExecuteDataSetBatchCoreAsync(sqlQueries, parameters, commandTimeoutSeconds, connectionString, cancellationToken, perfCaller)
                End If
                Return Await ExecuteDataSetCoreAsync(sqlQueries, parameters, commandTimeoutSeconds, connectionString, cancellationToken, perfCaller)
            Catch ex As SqlException When attempt = 0 AndAlso Not cancellationToken.IsCancellationRequested AndAlso IsTransientReadFailure(ex)
                ' Setting attempt to 1 makes the When filter false for later failures, so the next
                ' exception leaves the loop.
                attempt += 1
                retryRead = True
            End Try
            If retryRead Then
                ' The delay observes the token, so cancelling during the pause throws instead of
                ' retrying.
                Await Task.Delay(150, cancellationToken)
            End If
        Loop
    End Function

    ''' <summary>
    ''' Sends all statements as one command and expects exactly one result set per statement. Null
    ''' or empty input returns an empty DataSet, and a blank entry throws before any connection
    ''' opens.
    ''' </summary>
    Private Async Function ExecuteDataSetBatchCoreAsync(sqlQueries As String(), parameters As IEnumerable(Of SqlParameter),
                                                        commandTimeoutSeconds As Integer, connectionString As String,
                                                        cancellationToken As CancellationToken,
                                                        Optional perfCaller As String = Nothing) As Task(Of DataSet)
        Dim perfWatch As Stopwatch = Nothing
        Dim results As New DataSet()
        If sqlQueries Is Nothing OrElse sqlQueries.Length = 0 Then
            Return results
        End If
        ' The statements are checked as given; those that reach here as copies were cloned by the
        ' public callers before the asynchronous work began.
        For Each batchedSql In sqlQueries
            If String.IsNullOrWhiteSpace(batchedSql) Then
                Throw New ArgumentException("A batched read must contain one SELECT result per query.", NameOf(sqlQueries))
            End If
            EnsureReadOnlySql(batchedSql)
        Next

        Using connection As New SqlConnection(connectionString)
            Await connection.OpenAsync(cancellationToken)
            ' The same semicolon-on-its-own-line separator as the synchronous batch. Parameters
            ' are added once and shared by every statement in the batch.
            Using command As New SqlCommand(String.Join(vbCrLf & ";" & vbCrLf, sqlQueries), connection)
                command.CommandType = CommandType.Text
                command.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                AddClonedParameters(command, parameters)
                Using cancelRegistration = cancellationToken.Register(Sub() CancelCommand(command))
                    Using reader = Await command.ExecuteReaderAsync(CommandBehavior.SequentialAccess, cancellationToken)
                        ' Relies on table.Load moving to the next result set and the reader
                        ' closing once none remain. A closed reader before a load means too few
                        ' result sets. Example: three statements but two result sets throws on the
                        ' third pass.
                        For index = 0 To sqlQueries.Length - 1
                            cancellationToken.ThrowIfCancellationRequested()
                            If reader.IsClosed Then
                                Throw New InvalidOperationException("A batched read returned fewer result sets than expected.")
                            End If
                            Dim table As New DataTable()
                            table.Load(reader)
                            results.Tables.Add(table)
                        Next
                        ' An open reader after the last expected table means the batch returned
                        ' extra result sets, so the whole read fails.
                        If Not reader.IsClosed Then
                            Throw New InvalidOperationException("A batched read returned more result sets than expected.")
                        End If
                    End Using
                End Using
            End Using
        End Using

        cancellationToken.ThrowIfCancellationRequested()
        If perfWatch IsNot Nothing Then
            perfWatch.Stop()
            SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, CountResultRows(results), perfCaller)
        End If
        Return results
    End Function

    ''' <summary>
    ''' One command per statement on a single open connection. Blank entries become empty tables
    ''' without a server call, and every command receives its own clone of each parameter, so all
    ''' statements can use the same parameter names.
    ''' </summary>
    Private Async Function ExecuteDataSetCoreAsync(sqlQueries As String(), parameters As IEnumerable(Of SqlParameter),
                                                   commandTimeoutSeconds As Integer, connectionString As String,
                                                   cancellationToken As CancellationToken,
                                                   Optional perfCaller As String = Nothing) As Task(Of DataSet)
        Dim perfWatch As Stopwatch = Nothing
        Dim results As New DataSet()
        If sqlQueries Is Nothing OrElse sqlQueries.Length = 0 Then
            Return results
        End If
        For Each sqlQuery In sqlQueries
            Dim safeSql = If(sqlQuery, String.Empty).Trim()
            If safeSql <> String.Empty Then
                EnsureReadOnlySql(safeSql)
            End If
        Next

        Using connection As New SqlConnection(connectionString)
            Await connection.OpenAsync(cancellationToken)
            ' Cancellation is checked before each statement, so a cancel between statements stops
            ' the read without running the rest.
            For Each sqlQuery In sqlQueries
                cancellationToken.ThrowIfCancellationRequested()
                Dim safeSql = If(sqlQuery, String.Empty).Trim()
                Dim table As New DataTable()
                If safeSql <> String.Empty Then
                    Using command As New SqlCommand(safeSql, connection)
                        command.CommandType = CommandType.Text
                        command.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                        AddClonedParameters(command, parameters)
                        Using cancelRegistration = cancellationToken.Register(Sub() CancelCommand(command))
                            Using reader = Await command.ExecuteReaderAsync(CommandBehavior.SequentialAccess, cancellationToken)
                                table.Load(reader)
                            End Using
                        End Using
                    End Using
                End If
                results.Tables.Add(table)
            Next
        End Using

        cancellationToken.ThrowIfCancellationRequested()
        If perfWatch IsNot Nothing Then
            perfWatch.Stop()
            SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, CountResultRows(results), perfCaller)
        End If
        Return results
    End Function

    ''' <summary>
    ''' A hit returns a copy. Otherwise the caller joins the pending Lazy for the key or stores a
    ''' new one, and load itself is started by pendingLoad.Value outside the lock. A blank key gets
    ''' a Lazy that is not stored, so it is neither shared nor cached.
    ''' </summary>
    Friend Async Function GetCachedTableCoreAsync(scope As CacheReadScope, cacheKey As String, load As Func(Of Task(Of DataTable)),
                                                  cancellationToken As CancellationToken) As Task(Of DataTable)
        cancellationToken.ThrowIfCancellationRequested()
        Dim key = If(cacheKey, String.Empty).Trim()
        Dim pendingLoad As Lazy(Of Task(Of DataTable)) = Nothing

        SyncLock SessionCacheLock
            Dim cached As DataTable = Nothing
            If key <> String.Empty AndAlso IsCurrentCacheScope(scope) AndAlso SessionCache.TryGetValue(key, cached) Then
                Return cached.Copy()
            End If
            ' Concurrent callers of the same key share one pending load.
            If key = String.Empty OrElse Not scope.PendingTables.TryGetValue(key, pendingLoad) Then
                pendingLoad = New Lazy(Of Task(Of DataTable))(Function() load(), LazyThreadSafetyMode.ExecutionAndPublication)
                If key <> String.Empty Then
                    scope.PendingTables(key) = pendingLoad
                End If
            End If
        End SyncLock

        Dim loadTask As Task(Of DataTable)
        Try
            ' If load throws before returning a task, the pending entry is removed only if it is
            ' still this Lazy, so the next caller starts a new load.
            loadTask = pendingLoad.Value
        Catch
            SyncLock SessionCacheLock
                Dim current As Lazy(Of Task(Of DataTable)) = Nothing
                If scope.PendingTables.TryGetValue(key, current) AndAlso current Is pendingLoad Then
                    scope.PendingTables.Remove(key)
                End If
            End SyncLock
            Throw
        End Try

        ' Removes a faulted or cancelled load so later callers start again; successful loads are
        ' removed by PublishTable. Reading completed.Exception marks a fault as observed even when
        ' no caller is still waiting.
        DirectCast(loadTask, Task).ContinueWith(
            Sub(completed As Task)
                Dim observedException = completed.Exception
                If completed.IsFaulted OrElse completed.IsCanceled Then
                    SyncLock SessionCacheLock
                        Dim current As Lazy(Of Task(Of DataTable)) = Nothing
                        If scope.PendingTables.TryGetValue(key, current) AndAlso current Is pendingLoad Then
                            scope.PendingTables.Remove(key)
                        End If
                    End SyncLock
                End If
            End Sub, CancellationToken.None, TaskContinuationOptions.None, TaskScheduler.Default)

        ' RunContinuationsAsynchronously stops TrySetResult from running this method's
        ' continuation inline on the thread that cancelled.
        Dim cancelled As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
        Using cancelRegistration = cancellationToken.Register(Sub() cancelled.TrySetResult(True))
            ' Returns as soon as either the load finishes or this caller's token fires. A
            ' cancelling caller leaves without stopping the shared load.
            Await Task.WhenAny(New Task() {loadTask, cancelled.Task}).ConfigureAwait(False)
            cancellationToken.ThrowIfCancellationRequested()
            ' Awaiting the shared task passes the load's exception to every waiting caller.
            Dim loaded = Await loadTask.ConfigureAwait(False)
            cancellationToken.ThrowIfCancellationRequested()
            PublishTable(scope, key, loaded)
            ' Each waiter publishes and gets its own copy, so concurrent callers never share one
            ' DataTable instance.
            Return If(loaded, New DataTable()).Copy()
        End Using
    End Function

    ''' <summary>
    ''' Scalar loads are not shared: concurrent misses on one key each run their own load.
    ''' Cancellation is checked after the load, so a value that arrives after cancellation is not
    ''' cached.
    ''' </summary>
    Friend Async Function GetCachedScalarCoreAsync(scope As CacheReadScope, cacheKey As String, load As Func(Of Task(Of Object)),
                                                   cancellationToken As CancellationToken) As Task(Of Object)
        cancellationToken.ThrowIfCancellationRequested()
        Dim key = If(cacheKey, String.Empty).Trim()

        SyncLock SessionCacheLock
            Dim cached As Object = Nothing
            If key <> String.Empty AndAlso IsCurrentCacheScope(scope) AndAlso SessionScalarCache.TryGetValue(key, cached) Then
                Return cached
            End If
        End SyncLock

        ' The load runs outside the lock, and its own token comes from the public wrapper.
        Dim loaded As Object = Await load.Invoke().ConfigureAwait(False)
        cancellationToken.ThrowIfCancellationRequested()
        PublishScalar(scope, key, loaded)
        Return loaded
    End Function

    ''' <summary>
    ''' Core async scalar read without parameters. Blank SQL returns Nothing without connecting. The
    ''' token is passed to ExecuteScalarAsync and also registered to cancel the running command.
    ''' </summary>
    Private Async Function ExecuteScalarCoreAsync(sql As String, commandTimeoutSeconds As Integer, connectionString As String,
                                                  cancellationToken As CancellationToken,
                                                  Optional perfCaller As String = Nothing) As Task(Of Object)
        Dim perfWatch As Stopwatch = Nothing
        Dim safeSql = If(sql, String.Empty).Trim()
        If safeSql = String.Empty Then
            Return Nothing
        End If
        EnsureReadOnlySql(safeSql)

        Dim result As Object
        Using connection As New SqlConnection(connectionString)
            Await connection.OpenAsync(cancellationToken)
            Using command As New SqlCommand(safeSql, connection)
                command.CommandType = CommandType.Text
                command.CommandTimeout = Math.Max(1, commandTimeoutSeconds)
                Using cancelRegistration = cancellationToken.Register(Sub() CancelCommand(command))
                    result = Await command.ExecuteScalarAsync(cancellationToken)
                End Using
            End Using
        End Using

        If perfWatch IsNot Nothing Then
            perfWatch.Stop()
            SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("ReadOnlyLoader", perfWatch.ElapsedMilliseconds, CountResultRows(result), perfCaller)
        End If
        Return result
    End Function
End Module
