Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Threading

''' <summary>
''' Runs a studio query against the live database. The query must pass the SQL guard. Each pack it
''' names is checked against the user's scope and built as a CTE. The result is read inside a
''' rolled-back transaction, with a lock timeout and a row limit.
''' </summary>
Friend NotInheritable Class SilaReportStudioPackRunner

    ''' <summary>
    ''' Reading stops once this many rows are held, and the run is then marked incomplete rather
    ''' than failed.
    ''' </summary>
    Friend Const MaxRows As Integer = 50000
    ''' <summary>
    ''' Applied with SET LOCK_TIMEOUT; a read blocked longer fails with error 1222, which is
    ''' reported as TIMEOUT.
    ''' </summary>
    Friend Const LockTimeoutMs As Integer = 3000

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Denial, a rejected query, a timeout and a server error all come back as a run with an
    ''' ErrorCode; only cancellation is thrown. Every outcome, early returns included, is logged in
    ''' the Finally block.
    ''' </summary>
    Friend Shared Function Execute(ByVal ctx As VelratoReportStudioContext, ByVal sql As String, ByVal fromDate As Date?, ByVal toDate As Date?,
                            ByVal timeoutSeconds As Integer, ByVal token As CancellationToken) As SilaReportStudioPackRun
        Dim run As New SilaReportStudioPackRun With {.FromDate = fromDate, .ToDate = toDate}
        Dim timer As Stopwatch = Stopwatch.StartNew()
        Try
            token.ThrowIfCancellationRequested()
            SilaReportStudioService.Demand(ctx)

            Dim outerSql As String
            Dim parameters As New List(Of SqlParameter)()
            Dim today As Date
            Dim yearStart As Date
            Dim table As DataTable
            Dim complete As Boolean
            Dim builder As SqlConnectionStringBuilder
            ' The actor scope covers only the guard check and the pack building; the connection
            ' work below runs outside it.
            Using SilaReportStudioService.EnterActor(ctx)

                Dim verdict As SilaReportStudioSqlGuard.Verdict =
                    SilaReportStudioSqlGuard.Check(sql, SilaReportStudioPacks.GuardCatalogue(ctx))
                run.Verdict = verdict
                If Not verdict.Ok Then
                    run.ErrorCode = "INVALID_QUERY"
                    run.Message = verdict.Message
                    Return run
                End If

                ' one CTE per needed pack; only a pack that uses the period gets the dates
                Dim packsSql As New StringBuilder("WITH ")
                Dim first As Boolean = True
                For Each packName As String In verdict.Packs
                    Dim pack As SilaReportStudioPack = SilaReportStudioPacks.Find(packName)
                    If pack Is Nothing OrElse Not pack.Allowed(ctx) Then
                        ' the catalogue is already trimmed to what the user may read; this is a safety net
                        Throw New UnauthorizedAccessException("النطاق لا يسمح بقراءة هذه البيانات.")
                    End If
                    ' A pack that does not use the period gets no dates, so its tail cannot filter
                    ' by the run's range.
                    Dim built As SilaReportStudioPackSql =
                        pack.Build(ctx, If(pack.UsesPeriod, fromDate, CType(Nothing, Date?)), If(pack.UsesPeriod, toDate, CType(Nothing, Date?)))
                    If Not first Then packsSql.Append(", ")
                    packsSql.Append(packName).Append(" AS (").Append(built.Text).Append(")")
                    ' Each pack's parameters carry a prefix of their own, so adding them to one
                    ' list does not repeat a name.
                    parameters.AddRange(built.Parameters)
                    first = False
                Next

                ' the user's outer query reads the pack names; a query that opens its own WITH
                ' continues the list of CTEs instead of starting a second one
                Dim shapeSql As String = verdict.Sql
                ' WITH must be followed by whitespace, so a query starting with a longer word that
                ' begins with those letters is not split. For example, "WITH x AS (...) SELECT
                ' ..." is appended as ", x AS (...) SELECT ..." after the pack CTEs.
                If shapeSql.StartsWith("WITH", StringComparison.OrdinalIgnoreCase) AndAlso shapeSql.Length > 4 AndAlso Char.IsWhiteSpace(shapeSql(4)) Then
                    packsSql.Append(", ").Append(shapeSql.Substring(4).TrimStart())
                Else
                    packsSql.Append(" ").Append(shapeSql)
                End If
                outerSql = packsSql.ToString()
            End Using

            ' Two dates are supplied to every run: today, and the start of the current program year.
            ' That start comes from the program's configuration when it is set, and from 1 January
            ' when it is not.
            today = Date.Today
            yearStart = New Date(today.Year, 1, 1)
            ' Any failure while reading the configured start keeps 1 January.
            Try
                Dim schoolStart As Date? = SilaSchemaCatalog.GetProgramYearStartDate()
                If schoolStart.HasValue Then yearStart = MostRecent(schoolStart.Value, today)
            Catch
            End Try
            ' These four parameters are added after the pack parameters. A missing date is sent as
            ' NULL, and .Date drops the time of day.
            parameters.Add(New SqlParameter("@date_from", SqlDbType.[Date]) With {
                .Value = If(fromDate.HasValue, CType(fromDate.Value.[Date], Object), DBNull.Value)})
            parameters.Add(New SqlParameter("@date_to", SqlDbType.[Date]) With {
                .Value = If(toDate.HasValue, CType(toDate.Value.[Date], Object), DBNull.Value)})
            ' the most recent program-year start, available to every run
            parameters.Add(New SqlParameter("@fy_start", SqlDbType.[Date]) With {.Value = yearStart})
            ' the current date, available to every run
            parameters.Add(New SqlParameter("@today", SqlDbType.[Date]) With {.Value = today})

            table = New DataTable()
            complete = True
            builder = New SqlConnectionStringBuilder(ctx.Source)
            ' a web request uses single-use sessions, so pooling is turned off there
            If ctx.IsWeb Then builder.Pooling = False

            Using sql2 As New SqlConnection(builder.ConnectionString)
                sql2.Open()
                If ctx.IsWeb Then
                    ' installs the request's web session onto this connection and checks that it belongs to the user
                    VelratoStoreRepository.Exec(sql2, Nothing,
                        "EXEC sys.sp_set_session_context @key=N'sila_privacy_session',@value=NULL; " &
                        "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@session",
                        "@session", ctx.WebSessionID)
                    ' Exactly one matching row is required; zero rows or several rows both deny
                    ' the run.
                    If Convert.ToInt64(VelratoStoreRepository.Scalar(sql2, Nothing,
                        "SELECT COUNT(*) FROM sila_web.v1_ctx() WHERE UserNo=@actor AND SessionID=@session",
                        "@actor", ctx.Actor, "@session", ctx.WebSessionID), CultureInfo.InvariantCulture) <> 1 Then
                        Throw New UnauthorizedAccessException()
                    End If
                End If
                ' Serializable holds what the permission check reads steady until the check is
                ' done. The company lock is taken before the generation and binding are compared.
                Using dbTransaction As SqlTransaction = sql2.BeginTransaction(IsolationLevel.Serializable)
                    SilaPermissionPriorPolicyStore.LockCompanyForRead(sql2, dbTransaction)
                    ' A permission generation or source binding that has changed since the context
                    ' was made denies the run.
                    If SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(sql2, dbTransaction, ctx.Actor) <> ctx.Generation OrElse
                       SilaPermissionPriorPolicyStore.ReadSourceBinding(sql2, dbTransaction) <> ctx.SourceBinding Then
                        Throw New UnauthorizedAccessException()
                    End If
                    ' after the permission check the query reads committed data and waits
                    ' for a lock no longer than LockTimeoutMs
                    Using guard As New SqlCommand(
                        "SET TRANSACTION ISOLATION LEVEL READ COMMITTED; SET LOCK_TIMEOUT " & LockTimeoutMs.ToString(CultureInfo.InvariantCulture), sql2, dbTransaction)
                        ' The SET statements apply to this connection for the rest of the
                        ' transaction, so they must run before the user's command.
                        guard.ExecuteNonQuery()
                    End Using

                    Using command As New SqlCommand(outerSql, sql2, dbTransaction)
                        ' At least 5 seconds; a timeout of zero or less would otherwise reach
                        ' ADO.NET, where 0 means no limit.
                        command.CommandTimeout = Math.Max(5, timeoutSeconds)
                        For Each prm As SqlParameter In parameters
                            ' A SqlParameter can belong to only one command's collection, so the
                            ' command gets clones and the list keeps its own objects.
                            command.Parameters.Add(CType(CType(prm, ICloneable).Clone(), SqlParameter))
                        Next

                        ' Cancelling the token cancels the running command; the registration ends
                        ' when reading is done.
                        Using registration As CancellationTokenRegistration = token.Register(Sub() command.Cancel())
                            Dim reader As SqlDataReader = command.ExecuteReader(CommandBehavior.SingleResult)
                            Try
                                Dim columnNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                                For i As Integer = 0 To reader.FieldCount - 1
                                    Dim name As String = reader.GetName(i)
                                    ' A DataTable needs distinct column names. An empty name, or
                                    ' one that repeats ignoring case, is rejected and reported as
                                    ' QUERY_FAILED.
                                    If String.IsNullOrEmpty(name) OrElse Not columnNames.Add(name) Then
                                        Throw New InvalidOperationException("كل عمود ناتج يحتاج اسمًا مختلفًا (AS).")
                                    End If
                                    table.Columns.Add(name, reader.GetFieldType(i))
                                Next
                                Dim values(reader.FieldCount - 1) As Object
                                While reader.Read()
                                    ' The limit is checked after a row has been read. A result of
                                    ' exactly 50000 rows therefore stays complete, and only a
                                    ' 50001st row marks it incomplete.
                                    If table.Rows.Count >= MaxRows Then
                                        complete = False
                                        ' Cancelling keeps the reader from working through the
                                        ' rows that remain when it is closed.
                                        command.Cancel()
                                        Exit While
                                    End If
                                    reader.GetValues(values)
                                    table.Rows.Add(values)
                                End While
                            Finally
                                ' closing a reader cancelled at the row limit may fail; that error is expected
                                Try
                                    reader.Dispose()
                                Catch ex As SqlException When Not complete
                                End Try
                            End Try
                        End Using
                    End Using
                    ' A cancel that arrives after reading throws here; disposing the transaction
                    ' then rolls it back.
                    token.ThrowIfCancellationRequested()
                    ' the read changes nothing: roll back and release the locks
                    dbTransaction.Rollback()
                End Using
            End Using

            run.Ok = True
            run.Table = table
            run.Complete = complete
            Return run

        Catch ex As OperationCanceledException
            ' cancellation goes back to the caller
            Throw
        Catch ex As UnauthorizedAccessException
            run.ErrorCode = "DENIED"
            ' A blank message, or the framework's default text containing "Attempted", is replaced
            ' by the scope message. Messages the code sets itself are kept.
            run.Message = If(String.IsNullOrWhiteSpace(ex.Message) OrElse ex.Message.IndexOf("Attempted", StringComparison.Ordinal) >= 0,
                           "النطاق لا يسمح بقراءة هذه البيانات.", ex.Message)
            Return run
        Catch ex As SqlException
            ' Cancelling a command surfaces as a SqlException, so after a cancel request the error
            ' is reported as cancellation instead.
            If token.IsCancellationRequested Then Throw New OperationCanceledException(token)
            ' command timeout (-2), lock request timeout (1222) or deadlock victim (1205)
            If ex.Number = -2 OrElse ex.Number = 1222 OrElse ex.Number = 1205 Then
                run.ErrorCode = "TIMEOUT"
                run.Message = "الاستعلام أثقل من المسموح أو البيانات مشغولة الآن. ضيّق الفترة أو بسّط الاستعلام ثم أعد المحاولة."
            Else
                run.ErrorCode = "QUERY_FAILED"
                ' The server text is cut to 300 characters.
                run.Message = "رفض الخادم الاستعلام: " & Truncate(ex.Message, 300)
            End If
            Return run
        Catch ex As InvalidOperationException
            run.ErrorCode = "QUERY_FAILED"
            run.Message = Truncate(ex.Message, 300)
            Return run
        Finally
            ' Elapsed time is recorded for failed and denied runs as well.
            run.ElapsedMs = timer.ElapsedMilliseconds
            ' Log swallows its own errors, so logging never replaces the run or the exception
            ' being thrown.
            Log(ctx, sql, run)
        End Try
    End Function

    ' The most recent anniversary of the program-year start, on or before today. A start on
    ' 29 Feb falls on 28 Feb in a non-leap year, or the turn would be put off a whole year.
    Private Shared Function MostRecent(ByVal yearStart As Date, ByVal today As Date) As Date
        ' Example: a start of 1 Sep with today 15 Mar 2025 gives 1 Sep 2024. A start of 29 Feb
        ' with today 1 Mar 2025 gives 28 Feb 2025.
        Dim day As Integer = yearStart.Day
        If yearStart.Month = 2 AndAlso day = 29 AndAlso Not Date.IsLeapYear(today.Year) Then day = 28
        Dim thisYear As New Date(today.Year, yearStart.Month, day)
        If thisYear <= today Then Return thisYear
        ' the anniversary hasn't yet arrived this year: the current program year began last year
        day = yearStart.Day : If yearStart.Month = 2 AndAlso day = 29 AndAlso Not Date.IsLeapYear(today.Year - 1) Then day = 28
        Return New Date(today.Year - 1, yearStart.Month, day)
    End Function

    Private Shared Sub Log(ByVal ctx As VelratoReportStudioContext, ByVal sql As String, ByVal run As SilaReportStudioPackRun)
        Try
            ' A missing context is logged as user -1, and the query text is cut to 4000
            ' characters.
            SilaAiRuntimeLogger.WriteRuntimeEvent("STUDIO_PACK_QUERY", "",
                New Dictionary(Of String, Object) From {
                    {"user_no", If(ctx Is Nothing, -1L, ctx.Actor)},
                    {"sql", Truncate(If(sql, ""), 4000)},
                    {"packs", If(run.Verdict Is Nothing, "", String.Join(",", run.Verdict.Packs))},
                    {"succeeded", run.Ok},
                    {"rows", If(run.Table Is Nothing, 0, run.Table.Rows.Count)},
                    {"complete", run.Complete},
                    {"elapsed_ms", run.ElapsedMs},
                    {"error", Truncate(run.ErrorCode & " " & run.Message, 300)}})
        Catch
        End Try
    End Sub

    Private Shared Function Truncate(ByVal text As String, ByVal length As Integer) As String
        ' Nothing becomes an empty string, so callers can pass it freely.
        If text Is Nothing Then Return ""
        If text.Length <= length Then Return text
        Return text.Substring(0, length)
    End Function

End Class
