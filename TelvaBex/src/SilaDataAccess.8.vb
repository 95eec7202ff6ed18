' Invoice data is saved by running the database work on a thread-pool thread, while form control
' values are read on the caller's UI thread. Each async method first captures the connection
' string, the current culture and UI culture, and, where controls are read, the
' SynchronizationContext and thread id. The pool thread then applies those cultures, opens its own
' connection and uses `sync.Send` to fill a row from the form. Update commands and insert schemas
' are cached under string keys and evicted when a save fails. The two save methods report failure
' as a returned message, with an empty string for success. The line-entry method rethrows errors
' and returns a session whose serializable transaction is still open.
Option Strict Off

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Threading
Imports PrivaFen.MainLibalary

Partial Public Class SilaDataAccess
    Inherits EvnolorLibalary

    ''' <summary>
    ''' Fills a table from `SQL` and copies the form's control values into the first row only. It
    ''' then writes that row back when the values changed it. It returns a fixed message when the
    ''' query yields no rows, an empty string when nothing changed or the update succeeded, and the
    ''' exception message otherwise. Without a SynchronizationContext on the calling thread,
    ''' `sync.Send` fails inside the task and the failure comes back as a message.
    ''' </summary>
    Public Async Function SaveOpenedTableInvoices(Frm As System.Windows.Forms.Control, SQL As String, Optional UpdateCommandCacheKey As String = Nothing) As Task(Of String)
        ' These values are read before `Task.Run` because culture and SynchronizationContext
        ' belong to the current thread, and the pool thread would see its own.
        Dim ConStr As String = SQLconn.ConnectionString
        Dim culture = CultureInfo.CurrentCulture
        Dim uiCulture = CultureInfo.CurrentUICulture
        Dim sync = SynchronizationContext.Current
        Dim uiThreadId = Thread.CurrentThread.ManagedThreadId
        Return Await Task.Run(Of String)(
            Function()
                ' The pool thread's own cultures are saved so the Finally block can hand the
                ' thread back unchanged.
                Dim oldCulture = Thread.CurrentThread.CurrentCulture
                Dim oldUiCulture = Thread.CurrentThread.CurrentUICulture
                Dim sqlCon = New SqlConnection(ConStr)
                Try
                    ' Fill, Update and any value conversions on this thread now follow the
                    ' caller's culture rather than the pool thread's.
                    Thread.CurrentThread.CurrentCulture = culture
                    Thread.CurrentThread.CurrentUICulture = uiCulture
                    sqlCon.Open()
                    Try
                        ' The adapter keeps `SQL` as its SelectCommand, and SqlCommandBuilder
                        ' later derives the UPDATE statement from it.
                        Dim adapter As New SqlDataAdapter(SQL, sqlCon)
                        Dim table As New DataTable()
                        Try
                            adapter.Fill(table)
                            If table.Rows.Count = 0 Then
                                Return "عذراً... هذا السجل غير موجود"
                            End If
                            ' Only this row is edited, so any other fetched rows stay Unchanged
                            ' and `adapter.Update` writes nothing for them.
                            Dim row As DataRow = table.Rows(0)
                            Dim uiException As Exception = Nothing
                            ' `Send` blocks the pool thread until the delegate has run on the UI
                            ' thread, so the row is fully filled before `GetChanges` looks at it.
                            sync.Send(
                                Sub(state)
                                    Dim oldUiOperationCulture = Thread.CurrentThread.CurrentCulture
                                    Dim oldUiUiCulture = Thread.CurrentThread.CurrentUICulture
                                    Try
                                        ' If the context dispatches to a different thread than the
                                        ' one that called the method, this raises an error instead
                                        ' of reading controls from the wrong thread.
                                        If Thread.CurrentThread.ManagedThreadId <> uiThreadId Then
                                            Throw New InvalidOperationException(
                                                "Invoice control values were not captured on their UI thread.")
                                        End If
                                        ' The caller's cultures are applied on the UI thread for
                                        ' the fill and restored afterwards, so the UI thread's own
                                        ' settings are left as they were.
                                        Thread.CurrentThread.CurrentCulture = culture
                                        Thread.CurrentThread.CurrentUICulture = uiCulture
                                        ApplyLegacyControlValues(row, Frm, Nothing)
                                    Catch ex As Exception
                                        ' The exception is held here and rethrown after `Send`
                                        ' returns, so the pool thread's outer handler turns it
                                        ' into the returned message.
                                        uiException = ex
                                    Finally
                                        Thread.CurrentThread.CurrentCulture = oldUiOperationCulture
                                        Thread.CurrentThread.CurrentUICulture = oldUiUiCulture
                                    End Try
                                End Sub, Nothing)
                            If uiException IsNot Nothing Then Throw uiException

                            ' `GetChanges` returns Nothing when no row is Modified, for example
                            ' when every control value equals the fetched value, so no UPDATE is
                            ' sent. A non-null copy is disposed by the Using block.
                            Using changes As DataTable = table.GetChanges(DataRowState.Modified)
                                If changes Is Nothing Then Return ""
                            End Using

                            ' With no cache key, a new builder derives the update command for this
                            ' call and is disposed right after the update.
                            If String.IsNullOrEmpty(UpdateCommandCacheKey) Then
                                Using New SqlCommandBuilder(adapter)
                                    adapter.Update(table)
                                End Using
                            Else
                                ' With a cache key, the first call builds the update command and
                                ' stores it, and later calls with the same key reuse it.
                                Dim updateCommand As SqlCommand = GetCachedLegacyUpdateCommand(UpdateCommandCacheKey)
                                If updateCommand Is Nothing Then
                                    Using builder As New SqlCommandBuilder(adapter)
                                        updateCommand = builder.GetUpdateCommand()
                                        CacheLegacyUpdateCommand(UpdateCommandCacheKey, updateCommand)
                                    End Using
                                End If
                                Using updateCommand
                                    ' The connection is reassigned because a cached command may
                                    ' have been built on the connection of an earlier call.
                                    updateCommand.Connection = sqlCon
                                    adapter.UpdateCommand = updateCommand
                                    adapter.Update(table)
                                End Using
                            End If
                            Return ""
                        Finally
                            table.Dispose()
                            adapter.Dispose()
                        End Try
                    Catch ex As Exception
                        ' Any failure evicts the cached command for this key, so the next call
                        ' rebuilds it from the current query.
                        If Not String.IsNullOrEmpty(UpdateCommandCacheKey) Then
                            RemoveCachedLegacyUpdateCommand(UpdateCommandCacheKey)
                        End If
                        If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                        ' Errors are returned as text rather than thrown, so callers treat any
                        ' non-empty string as failure.
                        Return ex.Message
                    End Try
                Finally
                    sqlCon.Dispose()
                    Thread.CurrentThread.CurrentCulture = oldCulture
                    Thread.CurrentThread.CurrentUICulture = oldUiCulture
                End Try
            End Function)
    End Function

    ''' <summary>
    ''' The returned delegate reads the last `DocumentNo` of type 7777 inside the given transaction.
    ''' UPDLOCK and HOLDLOCK keep that range locked until the transaction ends, so a concurrent
    ''' reader in another transaction waits instead of reading the same value. It must be invoked
    ''' while `sqlTransaction` is still active. When no row exists, `ExecuteScalar` returns Nothing
    ''' and `Convert.ToString` passes an empty string on.
    ''' </summary>
    Private Shared Function CreateNextSerialReader(sqlCon As SqlConnection, sqlTransaction As SqlTransaction) As Func(Of String)
        Return Function()
                   Using transactionalNextSerialCommand As New SqlCommand(
                       "SELECT TOP(1) DocumentNo FROM dbo.TblGarmetraAmal WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=7777 ORDER BY GarmetraAmalID DESC",
                       sqlCon,
                       sqlTransaction)
                       Return TelvaBexModule.GetNextSerial(
                           Convert.ToString(transactionalNextSerialCommand.ExecuteScalar(), CultureInfo.CurrentCulture))
                   End Using
               End Function
    End Function

    ''' <summary>
    ''' Wraps the control fill as a row action. Unlike the save methods, the delegate does no thread
    ''' marshalling and runs on whichever thread invokes it.
    ''' </summary>
    Private Function CreateControlValuesFiller(Frm As System.Windows.Forms.Control) As Action(Of DataRow)
        Return Sub(row As DataRow)
                   ApplyLegacyControlValues(row, Frm, Nothing)
               End Sub
    End Function

    ''' <summary>
    ''' Defers applying the field and value pair text to a row until the action is invoked.
    ''' </summary>
    Private Shared Function CreateFieldAndValuePairsFiller(fieldAndValuePairs As String) As Action(Of DataRow)
        Return Sub(row As DataRow)
                   ApplyLegacyFieldAndValuePairs(row, fieldAndValuePairs)
               End Sub
    End Function

    ''' <summary>
    ''' Captures the list by reference, so changes made to it before invocation are seen when the
    ''' row is filled.
    ''' </summary>
    Private Shared Function CreateFieldValuesFiller(fieldValues As List(Of KeyValuePair(Of String, Object))) As Action(Of DataRow)
        Return Sub(row As DataRow)
                   ApplyFieldValues(row, fieldValues)
               End Sub
    End Function

    ''' <summary>
    ''' Inserts one row, built from the form's controls, into the table named by `tbl` inside a
    ''' single transaction. An optional `lease` stages header data into the row before the insert
    ''' and is confirmed only after the commit. `onSaved` receives a header row read inside the
    ''' transaction. The method returns an empty string on success and the exception message on
    ''' failure.
    ''' </summary>
    Friend Async Function SaveInvoiceBetweenTables(
            Frm As System.Windows.Forms.Control,
            tbl As String,
            Optional lease As SilaBranchInvoiceLease = Nothing,
            Optional cancellationToken As CancellationToken = Nothing,
            Optional onSaved As Action(Of DataRow) = Nothing) As Task(Of String)
        Dim ConStr As String = SQLconn.ConnectionString
        Dim culture = CultureInfo.CurrentCulture
        Dim uiCulture = CultureInfo.CurrentUICulture
        Dim sync = SynchronizationContext.Current
        Dim uiThreadId = Thread.CurrentThread.ManagedThreadId
        Return Await Task.Run(Of String)(
            Function()
                Dim oldCulture = Thread.CurrentThread.CurrentCulture
                Dim oldUiCulture = Thread.CurrentThread.CurrentUICulture
                Dim sqlCon = New SqlConnection(ConStr)
                Dim sqlTransaction As SqlTransaction = Nothing
                Try
                    Thread.CurrentThread.CurrentCulture = culture
                    Thread.CurrentThread.CurrentUICulture = uiCulture
                    sqlCon.Open()
                    sqlTransaction = sqlCon.BeginTransaction()
                    Dim insertSchemaCacheKey As String = Nothing
                    Try
                        ' The normalized name is quoted for use in SQL and also upper-cased into
                        ' the cache key, so names differing only in case share one cached schema.
                        ' The null character separates the connection string from the name inside
                        ' the key.
                        Dim normalizedResolvedName As String = NormalizeSqlIdentifierPath(tbl)
                        Dim resolvedTableName As String = QuoteSqlIdentifierPath(normalizedResolvedName)
                        insertSchemaCacheKey = String.Concat(ConStr, vbNullChar, normalizedResolvedName.ToUpperInvariant())
                        Dim schemaTable As DataTable = Nothing
                        Dim insertTable As DataTable = Nothing
                        Try
                            schemaTable = GetCachedLegacyInsertSchema(insertSchemaCacheKey)
                            If schemaTable Is Nothing Then
                                ' TOP(0) with SchemaOnly and KeyInfo returns column metadata but
                                ' no rows. The command carries the transaction because the
                                ' connection already has one pending.
                                Using SchemaCom As New SqlCommand("SELECT TOP(0) * FROM " & resolvedTableName, sqlCon, sqlTransaction)
                                    Using reader As SqlDataReader = SchemaCom.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                                        schemaTable = reader.GetSchemaTable()
                                    End Using
                                End Using

                                ' Only a schema with at least one column row is cached; an empty
                                ' result falls through to the error below.
                                If schemaTable IsNot Nothing AndAlso schemaTable.Rows.Count > 0 Then
                                    CacheLegacyInsertSchema(insertSchemaCacheKey, schemaTable)
                                End If
                            End If

                            If schemaTable Is Nothing OrElse schemaTable.Rows.Count = 0 Then
                                Throw New InvalidOperationException("تعذر قراءة بنية جدول الحفظ.")
                            End If

                            ' The new row is not added to the table until after the control fill
                            ' and lease staging, so it stays Detached while being filled.
                            insertTable = CreateLegacyInsertTable(schemaTable)
                            Dim insertRow As DataRow = insertTable.NewRow()
                            Dim uiException As Exception = Nothing
                            sync.Send(
                                Sub(state)
                                    Dim oldUiOperationCulture = Thread.CurrentThread.CurrentCulture
                                    Dim oldUiUiCulture = Thread.CurrentThread.CurrentUICulture
                                    Try
                                        If Thread.CurrentThread.ManagedThreadId <> uiThreadId Then
                                            Throw New InvalidOperationException(
                                                "Invoice control values were not captured on their UI thread.")
                                        End If
                                        Thread.CurrentThread.CurrentCulture = culture
                                        Thread.CurrentThread.CurrentUICulture = uiCulture
                                        ApplyLegacyControlValues(insertRow, Frm, Nothing)
                                    Catch ex As Exception
                                        uiException = ex
                                    Finally
                                        Thread.CurrentThread.CurrentCulture = oldUiOperationCulture
                                        Thread.CurrentThread.CurrentUICulture = oldUiUiCulture
                                    End Try
                                End Sub, Nothing)
                            If uiException IsNot Nothing Then Throw uiException

                            ' Cancellation is checked before the lease writes anything, and the
                            ' lease works on the same connection and transaction so its changes
                            ' roll back with the insert.
                            If lease IsNot Nothing Then
                                SilaCompanyLinkState.GuardOperation(cancellationToken)
                                lease.StageFirstHeader(sqlCon, sqlTransaction, insertRow)
                            End If
                            insertTable.Rows.Add(insertRow)

                            Using com As SqlCommand = CreateLegacyInsertCommand(resolvedTableName, schemaTable, insertRow, sqlCon, sqlTransaction)
                                com.ExecuteNonQuery()
                            End Using

                            ' The witness row is read before the commit and only when a callback
                            ' exists, so it reflects the insert as seen inside this transaction.
                            Dim committedHeader As DataRow = If(onSaved Is Nothing, Nothing, ReadInvoiceHeaderWitness(sqlCon, sqlTransaction, insertRow))
                            ' This is the last cancellation check. After `Commit`, cancelling no
                            ' longer undoes the save.
                            SilaCompanyLinkState.GuardOperation(cancellationToken)
                            sqlTransaction.Commit()
                            ' `Confirm` runs only after a successful commit. If `Commit` throws,
                            ' control goes to the catch block and the lease is never confirmed.
                            If lease IsNot Nothing Then
                                lease.Confirm()
                            End If
                            If onSaved IsNot Nothing Then
                                ' Runs on the pool thread, not the UI thread. The invoice is
                                ' already committed, so a callback error does not make the save
                                ' report failure.
                                Try
                                    onSaved.Invoke(committedHeader)
                                Catch
                                End Try
                            End If
                            Return ""
                        Finally
                            If insertTable IsNot Nothing Then insertTable.Dispose()
                            If schemaTable IsNot Nothing Then schemaTable.Dispose()
                        End Try
                    Catch ex As Exception
                        ' Any failure evicts the cached schema for this table, so the next save
                        ' re-reads the column metadata.
                        If Not String.IsNullOrEmpty(insertSchemaCacheKey) Then
                            RemoveCachedLegacyInsertSchema(insertSchemaCacheKey)
                        End If
                        If sqlCon.State = ConnectionState.Open Then sqlCon.Close()
                        If sqlTransaction IsNot Nothing Then
                            ' A failing rollback is swallowed so the caller still receives the
                            ' original error message.
                            Try
                                sqlTransaction.Rollback()
                            Catch
                            End Try
                        End If
                        Return ex.Message
                    End Try
                Finally
                    ' The transaction is disposed before the connection, and the thread's cultures
                    ' are restored last in both the success and failure paths.
                    If sqlTransaction IsNot Nothing Then sqlTransaction.Dispose()
                    sqlCon.Dispose()
                    Thread.CurrentThread.CurrentCulture = oldCulture
                    Thread.CurrentThread.CurrentUICulture = oldUiCulture
                End Try
            End Function)
    End Function

    ''' <summary>
    ''' Runs `SqlCommandBatch` on the pool thread through a new SilaDataAccess instance that uses
    ''' this instance's connection string. This instance's `SQLconn` is not touched from the pool
    ''' thread, and the new instance's connection is disposed afterwards. The method returns
    ''' whatever string `SqlCommandBatch` produces.
    ''' </summary>
    Public Async Function SqlCommandBatchStatment(SqlCommands As List(Of String)) As Task(Of String)
        Dim ConStr As String = SQLconn.ConnectionString
        Dim culture = CultureInfo.CurrentCulture
        Dim uiCulture = CultureInfo.CurrentUICulture
        Return Await Task.Run(Of String)(
            Function()
                Dim _dataAcc = New SilaDataAccess()
                Dim oldCulture = Thread.CurrentThread.CurrentCulture
                Dim oldUiCulture = Thread.CurrentThread.CurrentUICulture
                Try
                    Thread.CurrentThread.CurrentCulture = culture
                    Thread.CurrentThread.CurrentUICulture = uiCulture
                    _dataAcc.SQLconn.ConnectionString = ConStr
                    Return _dataAcc.SqlCommandBatch(SqlCommands)
                Finally
                    _dataAcc.SQLconn.Dispose()
                    Thread.CurrentThread.CurrentCulture = oldCulture
                    Thread.CurrentThread.CurrentUICulture = oldUiCulture
                End Try
            End Function)
    End Function

    ''' <summary>
    ''' Opens a line-entry session and runs one batch under a serializable transaction. The batch
    ''' takes a lock, inserts the line, applies optional fix SQL, and reads ratios, display results,
    ''' validation results, the optional tree row and the header row. It returns the session with
    ''' the transaction still open and its timeout started, so the caller must end it. On failure,
    ''' the session is disposed and the exception is rethrown.
    ''' </summary>
    Friend Async Function BeginInvoiceLineEntry(
            request As SilaInvoiceLineEntryRequest,
            fieldValues As List(Of KeyValuePair(Of String, Object)),
            cancellationToken As CancellationToken) As Task(Of SilaInvoiceLineEntrySession)
        Dim ConStr As String = SQLconn.ConnectionString
        Dim culture = CultureInfo.CurrentCulture
        Dim uiCulture = CultureInfo.CurrentUICulture
        ' The request decides here, on the calling thread, whether supplied mutation statements
        ' replace the generated insert.
        Dim useMutationStatements As Boolean =
            request.MutationStatements IsNot Nothing AndAlso request.MutationStatements.Count > 0
        Return Await Task.Run(Of SilaInvoiceLineEntrySession)(
            Function()
                Dim oldCulture = Thread.CurrentThread.CurrentCulture
                Dim oldUiCulture = Thread.CurrentThread.CurrentUICulture
                Dim session As SilaInvoiceLineEntrySession = Nothing
                Dim insertSchemaCacheKey As String = Nothing
                Try
                    Try
                        Dim lineOrderSql As String = Nothing
                        Dim grantCap As Boolean = False
                        Thread.CurrentThread.CurrentCulture = culture
                        Thread.CurrentThread.CurrentUICulture = uiCulture
                        Dim resolvedTableName As String = QuoteSqlIdentifierPath(NormalizeSqlIdentifierPath("TblFatoraHaraka"))
                        insertSchemaCacheKey = String.Concat(ConStr, vbNullChar, NormalizeSqlIdentifierPath("TblFatoraHaraka").ToUpperInvariant())
                        ' The session is created before the connection opens, so the catch block
                        ' can dispose the connection even if `Open` fails.
                        session = New SilaInvoiceLineEntrySession(New SqlConnection(ConStr), request, cancellationToken)
                        SilaCompanyLinkState.GuardOperation(cancellationToken)
                        session.Connection.Open()
                        SilaCompanyLinkState.GuardOperation(cancellationToken)
                        ' The 90-second timeout covers the whole combined batch built below.
                        Dim command As New SqlCommand() With {
                            .Connection = session.Connection,
                            .CommandTimeout = 90
                        }

                        Dim insertSql As String
                        If useMutationStatements Then
                            ' Each statement is sent as an NVARCHAR(MAX) parameter and run through
                            ' `sp_executesql`, so its text is not spliced into the batch. For two
                            ' statements, the batch holds `EXEC sys.sp_executesql @mutation0;` and
                            ' `EXEC sys.sp_executesql @mutation1;`. THROW in the CATCH rethrows
                            ' the first error and stops the batch.
                            Dim mutationBatch As New StringBuilder("BEGIN TRY" & Environment.NewLine)
                            For index As Integer = 0 To request.MutationStatements.Count - 1
                                ' One blank statement rejects the whole request before any SQL
                                ' runs.
                                If String.IsNullOrWhiteSpace(request.MutationStatements(index)) Then
                                    Throw New ArgumentException("Empty invoice mutation statement.")
                                End If
                                Dim parameterName As String = "@mutation" & index.ToString(CultureInfo.InvariantCulture)
                                command.Parameters.Add(parameterName, SqlDbType.NVarChar, -1).Value = request.MutationStatements(index)
                                mutationBatch.Append("EXEC sys.sp_executesql ").Append(parameterName).Append(";").AppendLine()
                            Next
                            mutationBatch.Append("END TRY BEGIN CATCH THROW; END CATCH")
                            insertSql = mutationBatch.ToString()
                        Else
                            ' The schema query runs before the transaction begins, so it needs no
                            ' transaction argument.
                            Dim schemaTable As DataTable = GetCachedLegacyInsertSchema(insertSchemaCacheKey)
                            If schemaTable Is Nothing Then
                                Using SchemaCom As New SqlCommand("SELECT TOP(0) * FROM " & resolvedTableName, session.Connection)
                                    Using reader As SqlDataReader = SchemaCom.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                                        schemaTable = reader.GetSchemaTable()
                                    End Using
                                End Using
                                If schemaTable IsNot Nothing AndAlso schemaTable.Rows.Count > 0 Then
                                    CacheLegacyInsertSchema(insertSchemaCacheKey, schemaTable)
                                End If
                            End If
                            If schemaTable Is Nothing OrElse schemaTable.Rows.Count = 0 Then
                                Throw New InvalidOperationException("تعذر قراءة بنية جدول الحفظ.")
                            End If
                            Using insertTable As DataTable = CreateLegacyInsertTable(schemaTable)
                                Dim insertRow As DataRow = insertTable.NewRow()
                                ' Field values are applied before the row is added and defaults
                                ' after. The checks below therefore see the final values.
                                ApplyFieldValues(insertRow, fieldValues)
                                insertTable.Rows.Add(insertRow)
                                ApplyInvoiceInsertDefaults(resolvedTableName, insertRow)
                                ' The line must name exactly the invoice and sheet of the request.
                                ' A missing or different value fails here, before any SQL is sent.
                                If insertRow.IsNull("FatoraID") OrElse insertRow.IsNull("DocumentType") Then
                                    Throw New InvalidOperationException("يلزم تحديد الفاتورة والدفتر قبل حفظ حركة الصنف.")
                                End If
                                If Convert.ToInt64(insertRow("FatoraID"), CultureInfo.InvariantCulture) <> request.Invoice OrElse
                                    Convert.ToInt64(insertRow("DocumentType"), CultureInfo.InvariantCulture) <> request.Sheet Then
                                    Throw New InvalidOperationException("FATORA_ID_MISMATCH")
                                End If
                                ' A row whose `HospitalInfo` equals "fat_khedma", compared without
                                ' regard to case, is refused as not eligible for this path.
                                If insertRow.Table.Columns.Contains("HospitalInfo") AndAlso
                                    Not insertRow.IsNull("HospitalInfo") AndAlso
                                    String.Equals(Convert.ToString(insertRow("HospitalInfo"), CultureInfo.InvariantCulture), "fat_khedma", StringComparison.OrdinalIgnoreCase) Then
                                    Throw New SilaInvoiceLineEntryNotEligibleException("HOSPITAL_SERVICE_LINE")
                                End If
                                ' Adds the row's values as parameters prefixed "@silaValue" to
                                ' `command` and returns the INSERT text that uses them.
                                insertSql = AppendLegacyInsert(command, resolvedTableName, schemaTable, insertRow, "@silaValue", Nothing)
                            End Using
                        End If

                        ' Keyed-lock support is checked before the transaction exists, hence the
                        ' Nothing transaction.
                        Dim keyedLocksAvailable As Boolean = SilaPostingLocks.KeyedAvailable(session.Connection, Nothing)
                        session.Transaction = session.Connection.BeginTransaction(IsolationLevel.Serializable)
                        Dim lockKeys As KeyValuePair(Of Long, Long)() = {New KeyValuePair(Of Long, Long)(request.Sheet, request.Invoice)}
                        ' A keyed lock on the (sheet, invoice) pair is used only when it is
                        ' available and its prefix SQL is non-empty. Otherwise the batch falls
                        ' back to the single global application lock below.
                        Dim keyedLockSql As String = If(Not keyedLocksAvailable, "", SilaPostingLocks.EnterSqlPrefix(session.Connection, session.Transaction, lockKeys))
                        Dim keyedLocked As Boolean = Not String.IsNullOrEmpty(keyedLockSql)
                        Dim lineOrderReady As Boolean = VelratoDocumentLineOrder.IsReady(session.Connection, Nothing, True)
                        lineOrderSql = VelratoDocumentLineOrder.OrderSql(lineOrderReady, "b")
                        ' The fallback takes an exclusive lock owned by the transaction, so commit
                        ' or rollback releases it. If the lock is not granted within 20000 ms,
                        ' `sp_getapplock` returns a negative result and the batch throws error
                        ' 51000 before inserting.
                        Dim lockSql As String = If(Not keyedLocked,
                            "DECLARE @result int; EXEC @result=sys.sp_getapplock @Resource=N'Sila.Invoice.InventoryPosting',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=20000; IF @result<0 THROW 51000,N'تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1; ",
                            keyedLockSql)
                        grantCap = VelratoStartupPerformanceSwitches.InvoiceEntryTripAGrantCap
                        ' Each display statement gets the line read order. Only the statement at
                        ' index 0 is capped, and only when the switch is on. With three statements
                        ' and `grantCap` True, the first is capped and the other two are left as
                        ' ordered.
                        Dim displayStatements As String() = request.DisplayStatements.Select(
                            Function(sql As String, index As Integer)
                                Dim ordered As String = SilaInvoiceLineOrderService.ApplyReadOrder(sql, lineOrderSql)
                                If index <> 0 OrElse Not grantCap Then
                                    Return ordered
                                End If
                                Return VelratoReadOnlyDataLoader.CapInvoiceDisplayGrant(ordered)
                            End Function).ToArray()

                        Dim batchSql As New StringBuilder()
                        batchSql.Append("SET NOCOUNT ON;").AppendLine()
                        batchSql.Append(lockSql).AppendLine()
                        batchSql.Append(SilaInvoiceDocumentPostingService.InvoiceMutationGuardBodySql()).AppendLine()
                        ' The insert runs only while the invoice exists, is not deleted and is
                        ' marked waiting, and no completed entry matches `@id`. Otherwise it is
                        ' skipped without raising an error, and the reads that follow still run.
                        batchSql.Append("IF EXISTS(SELECT 1 FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(Del,0)=0 AND ISNULL(DocumentWait,0)=1) AND NOT EXISTS(SELECT 1 FROM dbo.TblQaidNo WHERE @id>0 AND QaidID=@id AND ISNULL(QaidDon,0)<>0) ").Append("BEGIN ").Append(insertSql).Append("; END;").AppendLine()
                        If Not String.IsNullOrWhiteSpace(request.LineFixSql) Then
                            ' Optional fix SQL is guarded by the same condition as the insert.
                            batchSql.Append("IF EXISTS(SELECT 1 FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(Del,0)=0 AND ISNULL(DocumentWait,0)=1) AND NOT EXISTS(SELECT 1 FROM dbo.TblQaidNo WHERE @id>0 AND QaidID=@id AND ISNULL(QaidDon,0)<>0) ").Append("BEGIN ").Append(request.LineFixSql).Append("; END;").AppendLine()
                        End If
                        ' Declares the variable names the ratio SQL expects and copies them from
                        ' the batch parameters.
                        batchSql.Append("DECLARE @FatoraID bigint=@invoice, @DocumentType bigint=@sheet; ").Append(ItemRatiosCommandText(request.ExcludeMarbleServices)).Append(ItemRatiosExistingSql).AppendLine()
                        batchSql.Append(SilaInvoiceLineOrderService.OpeningStampSourceSql())
                        batchSql.Append(String.Join(";" & Environment.NewLine, displayStatements)).Append(";").AppendLine()
                        batchSql.Append(request.ValidationSql).AppendLine()
                        ' The tree query always produces one result set: either the real lookup or
                        ' an empty typed set. This keeps the number and order of result sets fixed
                        ' for `session.Parse`.
                        If request.KhazenaTreeID > 0L Then
                            batchSql.Append("SELECT TreeID FROM TblTree WHERE TreeID=@silaKhazena;").AppendLine()
                            command.Parameters.Add("@silaKhazena", SqlDbType.BigInt).Value = request.KhazenaTreeID
                        Else
                            batchSql.Append("SELECT CONVERT(bigint,NULL) AS TreeID WHERE 1=0;").AppendLine()
                        End If
                        ' The header is read last, and HOLDLOCK keeps its row locked until the
                        ' session's transaction ends.
                        batchSql.Append("SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet;")
                        command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = request.Invoice
                        command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = request.Sheet
                        If request.ValidationParameters IsNot Nothing Then
                            For Each validationParameter As SqlParameter In request.ValidationParameters
                                command.Parameters.Add(validationParameter)
                            Next
                        End If
                        ' SQL Server accepts at most 2100 parameters per request, so a batch above
                        ' 2000 is refused as not eligible instead of being sent.
                        If command.Parameters.Count > 2000 Then
                            Throw New SilaInvoiceLineEntryNotEligibleException("PARAMETER_LIMIT")
                        End If
                        command.CommandText = batchSql.ToString()
                        command.Transaction = session.Transaction
                        ' This is set before the batch runs, so it is already true if `Fill`
                        ' throws and the session is disposed in the catch block.
                        session.TransactionOpen = True
                        Dim results As New DataSet()
                        ' Disposing the command leaves the session's connection and transaction
                        ' open.
                        Using command
                            Using adapter As New SqlDataAdapter(command)
                                adapter.Fill(results)
                            End Using
                        End Using
                        ' The keyed locks are recorded against the transaction only after the
                        ' batch has run without error.
                        If keyedLocked Then
                            SilaPostingLocks.MarkKeyed(session.Transaction, lockKeys)
                        End If
                        ' The display statement count lets the session find where the display
                        ' result sets begin and end among the filled tables.
                        session.Parse(results, displayStatements.Length, keyedLocked, lineOrderReady)
                        SilaCompanyLinkState.GuardOperation(cancellationToken)
                        ' The timeout starts only after the final cancellation check passes, just
                        ' before the open session is handed to the caller.
                        session.StartTimeout()
                        Return session
                    Catch ex As Exception
                        ' Only SqlException evicts the cached schema. Validation errors such as
                        ' FATORA_ID_MISMATCH keep the cached entry.
                        If TypeOf ex Is SqlException AndAlso Not String.IsNullOrEmpty(insertSchemaCacheKey) Then
                            RemoveCachedLegacyInsertSchema(insertSchemaCacheKey)
                        End If
                        If session IsNot Nothing Then
                            session.Dispose()
                        End If
                        ' Unlike the save methods, errors here propagate to the awaiting caller
                        ' with their original stack.
                        Throw
                    End Try
                Finally
                    Thread.CurrentThread.CurrentCulture = oldCulture
                    Thread.CurrentThread.CurrentUICulture = oldUiCulture
                End Try
            End Function)
    End Function

End Class
