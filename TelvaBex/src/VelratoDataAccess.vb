' Extends the shared data-access library with invoice-aware inserts, guarded multi-statement SQL
' batches and background versions of both. Each batched statement runs through sp_executesql
' inside its own TRY/CATCH, its error message is collected in a session variable, and all messages
' are raised together at the end, so one failing statement doesn't stop the rest of its batch.
' Inserts into the invoice header and line tables are routed to a background insert path, while
' other tables fall through to the base class. Every asynchronous method captures its inputs, the
' connection string and cloned cultures on the calling thread, then does the work on a fresh
' instance inside Task.Run and restores the pool thread's cultures afterwards. Invoice mutations
' run in one serializable transaction that first asserts the document may still change, and a
' lock-guarded cache hands out copies of insert schemas.
Option Explicit On
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Threading
Imports System.Linq
Imports System.IO
Imports System.Globalization
Imports PrivaFen.MainLibalary
Partial Public Class SilaDataAccess
    Inherits PrivaFen.MainLibalary.EvnolorLibalary

    ' This guard installs the process-wide failure hook only once.
    Private Shared _diagnosticsInstalled As Integer
    ''' <summary>
    ''' Schemas keyed by ordinal (case-sensitive) name; entries are read and written only under
    ''' LegacyInsertSchemaCacheGate, and the cache owns its tables, since callers only ever receive
    ''' or supply copies.
    ''' </summary>
    Private ReadOnly LegacyInsertSchemaCache As New Dictionary(Of String, DataTable)(StringComparer.Ordinal)
    Private ReadOnly LegacyInsertSchemaCacheGate As New Object()
    Private ReadOnly LegacyUpdateCommandCache As New Dictionary(Of String, System.Data.SqlClient.SqlCommand)(StringComparer.Ordinal)
    Private ReadOnly LegacyUpdateCommandCacheGate As New Object()
    ''' <summary>
    ''' When the schema is not ready, the query still returns the VelratoExisting column, with the
    ''' value 0.
    ''' </summary>
    Friend Const ItemRatiosExistingSql As String = " IF @SchemaReady=1 SELECT COUNT_BIG(*) AS VelratoExisting FROM dbo.TblFatoraNisba WHERE FatoraID=@invoice AND DocumentType=@sheet AND ItemNisbaID IS NOT NULL ELSE SELECT CONVERT(bigint,0) AS VelratoExisting;"

    ''' <summary>
    ''' Sends UI failure reports to the error-details dialog, prefixing the operation with
    ''' "Library." and passing the remaining arguments empty or Nothing.
    ''' </summary>
    Protected Overrides Sub ReportUiFailure(ByVal message As String, ByVal failure As System.Exception, ByVal operation As String, ByVal severity As MessageBoxIcon)
        FrmVelratoErrorDetails.ShowFailureWithSeverity(message, failure, "Library." & operation, Nothing, "", severity, "")
    End Sub
    Public Sub New()
        ' CompareExchange swaps 0 for 1 and returns the old value, so exactly one constructor call
        ' across all threads sees 0 and attaches the capture handler; later instances, including
        ' the worker instances the background methods create, skip it.
        If Threading.Interlocked.CompareExchange(_diagnosticsInstalled, 1, 0) = 0 Then _
            AddHandler DatabaseOperationFailed,
                Sub(failure, operation) VelratoFailureDiagnostics.Capture(failure, "Library." & operation, "", Nothing)
    End Sub

    ' Combine the statements into delimited SQL-text batches.  Each statement
    ' runs through sp_executesql in its own TRY block and the collected error
    ' messages are raised together at the end of the batch.
    Friend Function SqlCommandBatch(ByVal statements As IEnumerable(Of String)) As String
        ' Null input throws at once; a blank statement throws only when reached, after any earlier
        ' full batch has already been sent to the server.
        If statements Is Nothing Then Throw New ArgumentNullException(NameOf(statements))
        Dim batch As New Text.StringBuilder()
        Dim statementCount = 0
        For Each statement As String In statements
            If String.IsNullOrWhiteSpace(statement) Then
                Throw New ArgumentException("Empty balance SQL statement.", NameOf(statements))
            End If
            ' A batch holds at most 64 statements and about 64 KiB of text.
            If statementCount > 0 AndAlso
               (statementCount >= 64 OrElse batch.Length + statement.Length * 2 > 65536) Then
                ' The limit check doubles the statement length because quote escaping can at most
                ' double it; e.g. a 60,000-character batch plus a 3,000-character statement gives
                ' 66,000 > 65,536, so the batch is flushed first. The first statement of a batch
                ' is never checked, so one oversized statement still forms its own batch. A
                ' flushed batch that reports errors ends the loop and the remaining statements are
                ' never sent.
                Dim boundaryError As String = FlushBalanceSqlBatch(batch)
                If Not String.IsNullOrWhiteSpace(boundaryError) Then Return boundaryError
                batch.Clear()
                statementCount = 0
            End If
            ' Each flushed text is a separate server batch, so the error variable must be declared
            ' again at the start of every batch.
            If statementCount = 0 Then batch.AppendLine("DECLARE @velratoBalanceErrors nvarchar(max)=N'';")
            batch.AppendLine("BEGIN TRY")
            ' Doubling single quotes lets the statement sit inside an N'...' literal;
            ' sp_executesql compiles it separately, so even a syntax error in it is caught by this
            ' TRY instead of failing the whole batch.
            batch.Append("EXEC sys.sp_executesql N'").Append(statement.Replace("'", "''")).AppendLine("';")
            batch.AppendLine("END TRY BEGIN CATCH")
            ' Messages are joined with CR LF; the CASE avoids a leading line break before the
            ' first message.
            batch.AppendLine("SET @velratoBalanceErrors=@velratoBalanceErrors+CASE WHEN LEN(@velratoBalanceErrors)=0 THEN N'' ELSE NCHAR(13)+NCHAR(10) END+ERROR_MESSAGE();")
            batch.AppendLine("END CATCH;")
            statementCount += 1
        Next
        ' No statements means no server call and an empty result.
        If statementCount = 0 Then Return ""
        Return FlushBalanceSqlBatch(batch)
    End Function

    Private Function FlushBalanceSqlBatch(ByVal batch As System.Text.StringBuilder) As String
        ' The collected text goes through %s and is cut to 2,047 characters, so later messages of
        ' a long error list are lost; severity 16 makes the batch fail, and whatever the base
        ' SqlCommand returns is passed back, where any non-blank result is treated as an error.
        batch.AppendLine("IF LEN(@velratoBalanceErrors)>0 BEGIN DECLARE @velratoBalanceMessage nvarchar(2047)=LEFT(@velratoBalanceErrors,2047); RAISERROR(N'%s',16,1,@velratoBalanceMessage); END;")
        Return SqlCommand(batch.ToString(), False)
    End Function

    Public Function SqlCommandBatchAsync(ByVal statements As IEnumerable(Of String)) As Task(Of String)
        If statements Is Nothing Then Throw New ArgumentNullException(NameOf(statements))
        ' The statements, connection string and cloned cultures are captured on the calling
        ' thread, so changes the caller makes after this call do not reach the task.
        Dim captured = New List(Of String)(statements)
        Dim connectionString = SQLconn.ConnectionString
        Dim culture = CType(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo)
        Dim uiCulture = CType(System.Globalization.CultureInfo.CurrentUICulture.Clone(), System.Globalization.CultureInfo)
        Return Task.Run(Function()
                            ' A fresh instance keeps the background work off this instance's
                            ' SQLconn; it receives only the connection string.
                            Dim worker = New SilaDataAccess()
                            Dim previousCulture = System.Globalization.CultureInfo.CurrentCulture
                            Dim previousUiCulture = System.Globalization.CultureInfo.CurrentUICulture
                            Try
                                System.Globalization.CultureInfo.CurrentCulture = culture
                                System.Globalization.CultureInfo.CurrentUICulture = uiCulture
                                worker.SQLconn.ConnectionString = connectionString
                                Return worker.SqlCommandBatch(captured)
                            Finally
                                ' Pool threads are reused, so the previous cultures are restored
                                ' even when the batch throws.
                                System.Globalization.CultureInfo.CurrentCulture = previousCulture
                                System.Globalization.CultureInfo.CurrentUICulture = previousUiCulture
                            End Try
                        End Function)
    End Function

    Friend Function SqlCommandDependentBatch(ByVal primaryStatements As IEnumerable(Of String), ByVal dependentStatements As IEnumerable(Of String)) As String
        If primaryStatements Is Nothing Then Throw New ArgumentNullException(NameOf(primaryStatements))
        If dependentStatements Is Nothing Then Throw New ArgumentNullException(NameOf(dependentStatements))
        Dim primary = New List(Of String)(primaryStatements)
        Dim dependent = New List(Of String)(dependentStatements)
        ' Without primary statements nothing runs, even when dependents were given.
        If primary.Count = 0 Then Return ""
        ' The count limit is checked before any text is built, so an oversized request sends
        ' nothing to the server.
        If primary.Count + dependent.Count > 64 Then Throw New ArgumentException("Dependent SQL batch exceeds the guarded statement limit.")
        Dim batch = New System.Text.StringBuilder("DECLARE @velratoBalanceErrors nvarchar(max)=N'';" & vbCrLf)
        For Each statement In primary : AppendCapturedBatchStatement(batch, statement) : Next
        If dependent.Count > 0 Then
            ' Dependent statements run only if every primary statement succeeded; e.g. if one of
            ' three primaries fails, no dependent runs and only the primary error is raised.
            batch.AppendLine("IF LEN(@velratoBalanceErrors)=0")
            batch.AppendLine("BEGIN")
            For Each statement In dependent : AppendCapturedBatchStatement(batch, statement) : Next
            batch.AppendLine("END;")
        End If
        batch.AppendLine("IF LEN(@velratoBalanceErrors)>0 BEGIN DECLARE @velratoBalanceMessage nvarchar(2047)=LEFT(@velratoBalanceErrors,2047); RAISERROR(N'%s',16,1,@velratoBalanceMessage); END;")
        ' The text limit is checked on the finished batch instead of splitting it as
        ' SqlCommandBatch does; more than 65,536 characters throws and nothing is sent.
        If batch.Length > 65536 Then Throw New ArgumentException("Dependent SQL batch exceeds the guarded text limit.")
        Return SqlCommand(batch.ToString(), False)
    End Function

    ''' <summary>
    ''' Wraps one statement as SqlCommandBatch does: quote-doubled, run by sp_executesql inside its
    ''' own TRY, with its error appended to the error variable, which the caller must already have
    ''' declared.
    ''' </summary>
    Private Shared Sub AppendCapturedBatchStatement(ByVal batch As System.Text.StringBuilder, ByVal statement As String)
        If String.IsNullOrWhiteSpace(statement) Then Throw New ArgumentException("Empty dependent SQL statement.")
        batch.AppendLine("BEGIN TRY")
        batch.Append("EXEC sys.sp_executesql N'").Append(statement.Replace("'", "''")).AppendLine("';")
        batch.AppendLine("END TRY BEGIN CATCH")
        batch.AppendLine("SET @velratoBalanceErrors=@velratoBalanceErrors+CASE WHEN LEN(@velratoBalanceErrors)=0 THEN N'' ELSE NCHAR(13)+NCHAR(10) END+ERROR_MESSAGE();")
        batch.AppendLine("END CATCH;")
    End Sub

    ''' <summary>
    ''' The argument checks and list copies happen on the calling thread, so a null argument throws
    ''' here rather than faulting the task.
    ''' </summary>
    Public Function SqlCommandDependentBatchAsync(ByVal primaryStatements As IEnumerable(Of String), ByVal dependentStatements As IEnumerable(Of String)) As Task(Of String)
        If primaryStatements Is Nothing Then Throw New ArgumentNullException(NameOf(primaryStatements))
        If dependentStatements Is Nothing Then Throw New ArgumentNullException(NameOf(dependentStatements))
        Dim primary = New List(Of String)(primaryStatements)
        Dim dependent = New List(Of String)(dependentStatements)
        Dim connectionString = SQLconn.ConnectionString
        Dim culture = CType(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo)
        Dim uiCulture = CType(System.Globalization.CultureInfo.CurrentUICulture.Clone(), System.Globalization.CultureInfo)
        Return Task.Run(Function()
                            Dim worker = New SilaDataAccess()
                            Dim previousCulture = System.Globalization.CultureInfo.CurrentCulture
                            Dim previousUiCulture = System.Globalization.CultureInfo.CurrentUICulture
                            Try
                                System.Globalization.CultureInfo.CurrentCulture = culture
                                System.Globalization.CultureInfo.CurrentUICulture = uiCulture
                                worker.SQLconn.ConnectionString = connectionString
                                Return worker.SqlCommandDependentBatch(primary, dependent)
                            Finally
                                System.Globalization.CultureInfo.CurrentCulture = previousCulture
                                System.Globalization.CultureInfo.CurrentUICulture = previousUiCulture
                            End Try
                        End Function)
    End Function

    ' Invoice tables go through the asynchronous insert path; all other
    ' tables use the base insert.
    Friend Function AddNewRowWithInvoiceDefaults(ByVal tableName As String, ByVal fieldAndValue As String) As String
        ' Only the last dot-separated part without brackets is compared, case-insensitively, so
        ' "[dbo].[TblFatora]" and "TblFatora" both match. GetResult blocks and rethrows the task's
        ' own exception rather than an AggregateException.
        Dim unqualified = tableName.Replace("[", "").Replace("]", "").Split("."c).Last().Trim()
        If String.Equals(unqualified, "TblFatora", StringComparison.OrdinalIgnoreCase) OrElse _
           String.Equals(unqualified, "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) Then _
            Return AddNewRowAsync(tableName, fieldAndValue).GetAwaiter().GetResult()
        Return MyBase.AddNewRow(tableName, fieldAndValue)
    End Function

    ''' <summary>
    ''' Hides the base two-argument insert, so callers using this type also get invoice routing.
    ''' </summary>
    Public Overloads Function AddNewRow(ByVal tableName As String, ByVal fieldAndValue As String) As String
        Return AddNewRowWithInvoiceDefaults(tableName, fieldAndValue)
    End Function

    ' For invoice tables, check for an existing row before the insert.
    Public Overloads Function AddNewRow(ByVal tableName As String, ByVal criteriaName As String, ByVal criteriaValue As String, ByVal fieldAndValue As String, ByVal criteriaIsString As Boolean) As String
        Dim unqualified = tableName.Replace("[", "").Replace("]", "").Split("."c).Last().Trim()
        ' Non-invoice tables skip the duplicate check here and use the base overload with the same
        ' arguments.
        If Not String.Equals(unqualified, "TblFatora", StringComparison.OrdinalIgnoreCase) AndAlso _
           Not String.Equals(unqualified, "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) Then _
            Return MyBase.AddNewRow(tableName, criteriaName, criteriaValue, fieldAndValue, criteriaIsString)
        ' A numeric criterion is parsed in the current culture and written in invariant form, e.g.
        ' "1,5" under a comma-decimal culture becomes 1.5; non-numeric text throws
        ' FormatException. A string criterion becomes an N'...' literal with doubled quotes.
        Dim criteria As String = QuoteSqlIdentifierPath(NormalizeSqlIdentifierPath(criteriaName)) & "=" & _
            If(criteriaIsString, "N'" & criteriaValue.Replace("'", "''") & "'", Decimal.Parse(criteriaValue, System.Globalization.CultureInfo.CurrentCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
        ' When a matching row exists, the fixed duplicate-record message is returned and no insert
        ' is tried.
        If MyBase.CheckRecordExsist("SELECT 1 FROM " & QuoteSqlIdentifierPath(NormalizeSqlIdentifierPath(tableName)) & " WHERE " & criteria) Then Return "عذراً... هذا السجل موجود مسبقا"
        Return AddNewRowWithInvoiceDefaults(tableName, fieldAndValue)
    End Function

    ' Every invoice-detail mutation runs inside a short serializable
    ' transaction that checks the document state before the row statements run.
    Public Function InvoiceMutationBatchAsync(ByVal invoice As Long, ByVal sheet As Long, ByVal statements As IEnumerable(Of String)) As Task(Of String)
        If statements Is Nothing Then Throw New ArgumentNullException(NameOf(statements))
        ' The statements are copied to an array before the task starts.
        Dim captured = statements.ToArray()
        Dim connectionString = SQLconn.ConnectionString
        Return Task.Run(Function()
                            Dim connection = New System.Data.SqlClient.SqlConnection(connectionString)
                            connection.Open()
                            ' Serializable keeps the ranges read by the document-state check
                            ' locked until commit, so the state cannot change between the check
                            ' and the row writes.
                            Dim transaction = connection.BeginTransaction(System.Data.IsolationLevel.Serializable)
                            Try
                                ' The client connection id identifies this physical session,
                                ' letting the rollback check notice if the connection was
                                ' replaced.
                                Dim originalSession = connection.ClientConnectionId
                                ' Retry is passed as False, so a deadlock escapes like any other
                                ' error and the call returns True once committed; success yields
                                ' an empty string, while every failure faults the task.
                                If Not CompleteInvoiceMutationAttempt(
                                    Sub() WriteGuardedInvoiceMutations(connection, transaction, invoice, sheet, captured),
                                    Function() ConfirmInvoiceMutationRollback(connection, transaction, originalSession),
                                    Sub() transaction.Commit(), False) Then _
                                    Throw New InvalidOperationException("INVOICE_MUTATION_ROLLBACK_UNCONFIRMED")
                                Return ""
                            Catch
                                Try
                                    ' A transaction with no connection has already finished, so
                                    ' rollback is tried only while it is still attached.
                                    If transaction.Connection IsNot Nothing Then transaction.Rollback()
                                Catch ex As InvalidOperationException
                                    ' The transaction has already completed on the server.
                                End Try
                                ' The original exception is rethrown after the rollback attempt.
                                Throw
                            Finally
                                ' Both are disposed on every path, after commit or rollback.
                                transaction.Dispose() : connection.Dispose()
                            End Try
                        End Function)
    End Function

    ' A deadlock may be reported as retryable only after the rollback has been
    ' confirmed; every other SQL failure escapes to the caller.
    Private Shared Function CompleteInvoiceMutationAttempt(ByVal write As Action, ByVal confirmRollback As Func(Of Boolean), ByVal commit As Action, ByVal retryAllowed As Boolean) As Boolean
        ' Commit runs only after every write succeeded. With retry allowed, a deadlock-victim
        ' error (1205) returns False only when the rollback is confirmed, so the caller may retry;
        ' an unconfirmed rollback rethrows the deadlock, and any other exception passes through
        ' untouched.
        Try
            write()
        Catch ex As SqlException When retryAllowed AndAlso ex.Number = 1205
            If confirmRollback() Then Return False
            Throw
        End Try

        commit()
        Return True
    End Function

    Private Shared Function ConfirmInvoiceMutationRollback(ByVal connection As System.Data.SqlClient.SqlConnection, ByVal transaction As System.Data.SqlClient.SqlTransaction, ByVal originalSession As Guid) As Boolean
        ' A closed connection or a changed session id means the original transaction can no longer
        ' be checked, so the answer is False.
        If connection.State <> ConnectionState.Open OrElse connection.ClientConnectionId <> originalSession Then Return False
        Try
            If Not transaction.Connection Is Nothing Then
                Try
                    ' Error 3903 means the server had no open transaction left; it is swallowed
                    ' and the query below decides.
                    transaction.Rollback()
                Catch ex As InvalidOperationException
                ' The transaction has already completed.
                Catch ex As SqlException When ex.Number = 3903
                ' The server has no open transaction left to roll back.
                End Try
            End If

            ' Confirmation needs both a zero transaction count and no transaction state on the
            ' session, and the session id is checked again after the query.
            Using command As New System.Data.SqlClient.SqlCommand("SELECT CASE WHEN @@TRANCOUNT=0 AND XACT_STATE()=0 THEN 1 ELSE 0 END", connection)
                Return Convert.ToInt32(command.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) = 1 AndAlso
                    connection.ClientConnectionId = originalSession
            End Using
        Catch ex As SqlException
            ' Any failure while checking counts as unconfirmed.
            Return False
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function

    Private Shared Sub WriteGuardedInvoiceMutations(ByVal connection As System.Data.SqlClient.SqlConnection, ByVal transaction As System.Data.SqlClient.SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal captured As String())
        ' With the switch on, up to 128 statements ride inside the guard call; e.g. 300 statements
        ' give 128 there, then batches 128–255 and 256–299. With it off, the guard runs alone and
        ' batching starts at 0.
        Dim firstTailBatchCount = If(VelratoStartupPerformanceSwitches.InvoiceEntryBatch, Math.Min(128, captured.Length), 0)
        If firstTailBatchCount > 0 Then
            ' Carry the first row batch as the tail of the waited-invoice guard,
            ' so it runs only while the invoice is still waiting and not posted.
            Dim firstTailParameters = New List(Of System.Data.SqlClient.SqlParameter)()
            ' The tail runs only while the invoice exists, is not deleted and is waiting, and no
            ' entry with the @id value is posted; @id is not among the parameters added here.
            Dim firstTail = New System.Text.StringBuilder(
                "IF EXISTS(SELECT 1 FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(Del,0)=0 AND ISNULL(DocumentWait,0)=1) AND " &
                "NOT EXISTS(SELECT 1 FROM dbo.TblQaidNo WHERE @id>0 AND QaidID=@id AND ISNULL(QaidDon,0)<>0) BEGIN BEGIN TRY" & System.Environment.NewLine)
            For i As Integer = 0 To firstTailBatchCount - 1
                ' A blank statement throws before the guard runs, and the caller then rolls back.
                If String.IsNullOrWhiteSpace(captured(i)) Then Throw New ArgumentException("Empty invoice mutation statement.")
                ' Statements go in as nvarchar(max) parameters named by their absolute index, so
                ' they need no quote escaping and names never clash across batches.
                Dim parameterName = "@mutation" & i.ToString(System.Globalization.CultureInfo.InvariantCulture)
                firstTailParameters.Add(New System.Data.SqlClient.SqlParameter(parameterName, System.Data.SqlDbType.NVarChar, -1) With {.Value = captured(i)})
                firstTail.Append("EXEC sys.sp_executesql ").Append(parameterName).Append(";").AppendLine()
            Next
            ' THROW in CATCH rethrows the original error, so its number (such as 1205) reaches the
            ' client unchanged and the rest of the batch stops.
            firstTail.Append("END TRY BEGIN CATCH THROW; END CATCH; END;")
            SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowedWithTail(
                connection, transaction, invoice, sheet, firstTail.ToString(), firstTailParameters, True, True)
        Else
            SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowedWithTail(connection, transaction, invoice, sheet, Nothing, Nothing, True, True)
        End If
        ' Later batches run in the same transaction; a failure here leaves earlier batches to be
        ' undone by the caller's rollback.
        For batchStart As Integer = firstTailBatchCount To captured.Length - 1 Step 128
            Using command As New System.Data.SqlClient.SqlCommand()
                command.Connection = connection
                command.Transaction = transaction
                ' Each batch of at most 128 statements gets 30 seconds.
                command.CommandTimeout = 30
                Dim batch = New System.Text.StringBuilder("BEGIN TRY" & System.Environment.NewLine)
                For i As Integer = batchStart To Math.Min(batchStart + 127, captured.Length - 1)
                    If String.IsNullOrWhiteSpace(captured(i)) Then Throw New ArgumentException("Empty invoice mutation statement.")
                    Dim parameterName = "@mutation" & i.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    command.Parameters.Add(parameterName, System.Data.SqlDbType.NVarChar, -1).Value = captured(i)
                    batch.Append("EXEC sys.sp_executesql ").Append(parameterName).Append(";").AppendLine()
                Next
                batch.Append("END TRY BEGIN CATCH THROW; END CATCH;")
                command.CommandText = batch.ToString()
                command.ExecuteNonQuery()
            End Using
        Next

    End Sub

    Public Function AddNewRowAsync(ByVal tableName As String, ByVal fieldAndValue As String) As Task(Of String)
        ' The legacy string is parsed inside the fill action, so parsing happens on the background
        ' thread under the copied culture and a bad string faults the task instead of throwing
        ' here.
        Return AddFieldRowCoreAsync(tableName, Sub(target) EvnolorLibalary.ApplyFieldValues(target, EvnolorLibalary.SnapshotFieldValues(EvnolorLibalary.ParseLegacyFieldValues(fieldAndValue))))
    End Function

    Public Function AddFieldRow(ByVal tableName As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object))) As String
        Dim unqualified = tableName.Replace("[", "").Replace("]", "").Split("."c).Last().Trim()
        ' Invoice tables block on the background insert path; other tables use the base insert for
        ' field pairs.
        If String.Equals(unqualified, "TblFatora", StringComparison.OrdinalIgnoreCase) OrElse _
           String.Equals(unqualified, "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) Then Return AddFieldRowAsync(tableName, values).GetAwaiter().GetResult()
        Return MyBase.AddNewRow(tableName, values)
    End Function

    Public Function AddFieldRowAsync(ByVal tableName As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object))) As Task(Of String)
        ' The values are snapshotted on the calling thread, so later changes to the caller's
        ' collection are not seen by the task.
        Dim captured = EvnolorLibalary.SnapshotFieldValues(values)
        Return AddFieldRowCoreAsync(tableName, Sub(target) EvnolorLibalary.ApplyFieldValues(target, captured))
    End Function

    Public Function AddInvoiceLinesBatchAsync(ByVal tableName As String, ByVal rows As IEnumerable(Of String), ByVal invoice As Long, ByVal sheet As Long) As Task(Of String)
        If rows Is Nothing Then Throw New ArgumentNullException(NameOf(rows))
        ' Only the invoice lines table is accepted here.
        If Not String.Equals(tableName.Replace("[", "").Replace("]", "").Split("."c).Last().Trim(), "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) Then
            Return Task.FromResult(Of String)("INVOICE_LINES_TABLE_NOT_ALLOWED")
        End If
        If invoice <= 0 Then Return Task.FromResult(Of String)("FATORA_ID_REQUIRED")
        If sheet <= 0 Then Return Task.FromResult(Of String)("DOCUMENT_TYPE_REQUIRED")
        Dim captured = rows.ToArray()
        ' No rows gives an empty result without a database call.
        If captured.Length = 0 Then Return Task.FromResult(Of String)("")
        Dim connectionString = SQLconn.ConnectionString
        Dim culture = CType(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo)
        Dim uiCulture = CType(System.Globalization.CultureInfo.CurrentUICulture.Clone(), System.Globalization.CultureInfo)
        Return Task.Run(Function()
                            Dim worker = New SilaDataAccess()
                            Dim previousCulture = System.Globalization.CultureInfo.CurrentCulture
                            Dim previousUiCulture = System.Globalization.CultureInfo.CurrentUICulture
                            Try
                                System.Globalization.CultureInfo.CurrentCulture = culture
                                System.Globalization.CultureInfo.CurrentUICulture = uiCulture
                                worker.SQLconn.ConnectionString = connectionString
                                ' The worker instance is passed so the batch uses the copied
                                ' connection string.
                                Return ModPerformance.AddInvoiceLineRowsBatch(worker, captured, invoice, sheet)
                            Finally
                                System.Globalization.CultureInfo.CurrentCulture = previousCulture
                                System.Globalization.CultureInfo.CurrentUICulture = previousUiCulture
                            End Try
                        End Function)
    End Function

    Public Shared Function WithNumericDimensionFields(ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), ByVal ParamArray fragments As String()) As IEnumerable(Of KeyValuePair(Of String, Object))
        ' Parse only the known dimension identifiers, keep them non-negative,
        ' and append them to the original value collection.
        Dim merged = EvnolorLibalary.SnapshotFieldValues(values)
        ' Blank fragments are skipped. Keys are compared case-sensitively with the four allowed
        ' names; e.g. ", ProjectID=5, BranchID=2" yields ProjectID 5 and BranchID 2 as Long
        ' values, while "-1" or "5.5" throws FIELD_DIMENSION_VALUE_INVALID.
        For Each fragment In fragments
            If String.IsNullOrWhiteSpace(fragment) Then Continue For
            For Each item In EvnolorLibalary.ParseLegacyFieldValues(fragment.Trim().TrimStart(","c))
                If item.Key <> "ProjectID" AndAlso item.Key <> "BranchID" AndAlso item.Key <> "ProjectItemID" AndAlso item.Key <> "EnterNo" Then Throw New ArgumentException("FIELD_DIMENSION_INVALID")
                Dim dimension As Long
                If Not Long.TryParse(Convert.ToString(item.Value, System.Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, dimension) OrElse dimension < 0 Then Throw New ArgumentException("FIELD_DIMENSION_VALUE_INVALID")
                ' Pairs are appended, not merged, so a key already in values is present twice
                ' afterwards.
                merged.Add(New KeyValuePair(Of String, Object)(item.Key, dimension))
            Next
        Next
        ' A fresh snapshot is returned rather than the working list.
        Return EvnolorLibalary.SnapshotFieldValues(merged)
    End Function

    ' Accept only a generated ", SlahiaDate=yyyy-MM-dd" expiry tag.
    Public Shared Function WithGeneratedExpiryField(ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), ByVal fragment As String) As IEnumerable(Of KeyValuePair(Of String, Object))
        Dim merged = EvnolorLibalary.SnapshotFieldValues(values)
        If String.IsNullOrWhiteSpace(fragment) Then Return merged
        ' The pattern is anchored at both ends and needs the leading comma; it accepts any digits,
        ' so a month of 13 passes the regex but ParseExact then throws FormatException.
        Dim expiryTag = Text.RegularExpressions.Regex.Match(fragment, "\A,\s*SlahiaDate=(\d{4}-\d{2}-\d{2})\z")
        If Not expiryTag.Success Then Throw New ArgumentException("FIELD_EXPIRY_TAG_INVALID")
        merged.Add(New KeyValuePair(Of String, Object)("SlahiaDate", Date.ParseExact(expiryTag.Groups(1).Value, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)))
        Return EvnolorLibalary.SnapshotFieldValues(merged)
    End Function

    Public Function ReplaceFieldRow(ByVal tableName As String, ByVal criteria As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object))) As String
        ' Passes straight to the base delete-and-insert; unlike AddFieldRow there is no
        ' invoice-table routing.
        Return MyBase.AddNewRowByDelete(tableName, criteria, values)
    End Function

    Public Function ReplaceFieldRow(ByVal tableName As String, ByVal criteriaName As String, ByVal criteriaValue As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), Optional ByVal criteriaIsString As Boolean = False) As String
        Return MyBase.AddNewRowByDelete(tableName, criteriaName, criteriaValue, values, criteriaIsString)
    End Function

    Public Function UpdateFieldRow(ByVal tableName As String, ByVal criteriaName As String, ByVal criteriaValue As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), Optional ByVal criteriaIsString As Boolean = False) As String
        ' Delegates to the base update with its final argument fixed at 0.
        Return MyBase.UpdateRow(tableName, criteriaName, criteriaValue, values, criteriaIsString, 0)
    End Function

    ''' <summary>
    ''' Shared by both background insert paths: the fill action and copied settings run on a fresh
    ''' instance, whose base AddNewRow overload receives the action to fill the new row.
    ''' </summary>
    Private Function AddFieldRowCoreAsync(ByVal tableName As String, ByVal fill As Action(Of DataRow)) As Task(Of String)
        Dim connectionString = SQLconn.ConnectionString
        Dim culture = CType(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo)
        Dim uiCulture = CType(System.Globalization.CultureInfo.CurrentUICulture.Clone(), System.Globalization.CultureInfo)
        Return Task.Run(Function()
                            Dim worker = New SilaDataAccess()
                            Dim previousCulture = System.Globalization.CultureInfo.CurrentCulture
                            Dim previousUiCulture = System.Globalization.CultureInfo.CurrentUICulture
                            Try
                                System.Globalization.CultureInfo.CurrentCulture = culture
                                System.Globalization.CultureInfo.CurrentUICulture = uiCulture
                                worker.SQLconn.ConnectionString = connectionString
                                Return worker.AddNewRow(tableName, fill)
                            Finally
                                System.Globalization.CultureInfo.CurrentCulture = previousCulture
                                System.Globalization.CultureInfo.CurrentUICulture = previousUiCulture
                            End Try
                        End Function)
    End Function

    Public Function WarmLegacyInsertSchemasAsync(ByVal tableNames As IEnumerable(Of String), Optional ByVal cancellationToken As CancellationToken = Nothing) As Task
        If tableNames Is Nothing Then Throw New ArgumentNullException(NameOf(tableNames))
        Dim connectionString = SQLconn.ConnectionString
        Dim culture = CType(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo)
        Dim uiCulture = CType(System.Globalization.CultureInfo.CurrentUICulture.Clone(), System.Globalization.CultureInfo)
        ' Deduplicate the requested tables and warm each schema on its own
        ' task with the caller's connection settings and culture.
        Dim distinctTableNames = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Names are normalized before deduplication, names equal apart from case become one task,
        ' and blank names are dropped.
        For Each tableName In tableNames
            If Not String.IsNullOrWhiteSpace(tableName) Then distinctTableNames.Add(NormalizeSqlIdentifierPath(tableName))
        Next

        Dim tasks = New List(Of Task)()
        For Each tableName In distinctTableNames
            ' A per-iteration copy is what the lambda captures.
            Dim resolvedTableName = tableName
            tasks.Add(Task.Run(Sub()
                                     Dim worker = New SilaDataAccess()
                                     Dim previousCulture = CultureInfo.CurrentCulture
                                     Dim previousUiCulture = CultureInfo.CurrentUICulture
                                     Try
                                         CultureInfo.CurrentCulture = culture
                                         CultureInfo.CurrentUICulture = uiCulture
                                         worker.SQLconn.ConnectionString = connectionString
                                         GetCachedLegacyInsertSchema(resolvedTableName, cancellationToken)
                                     Finally
                                         CultureInfo.CurrentCulture = previousCulture
                                         CultureInfo.CurrentUICulture = previousUiCulture
                                     End Try
                                 End Sub))
        Next
        ' Completes when every table's task finishes; an empty set yields an already completed
        ' task.
        Return Task.WhenAll(tasks)
    End Function

    Private Function GetCachedLegacyInsertSchema(ByVal cacheKey As String) As DataTable
        SyncLock LegacyInsertSchemaCacheGate
            Dim cachedSchema As DataTable = Nothing
            If LegacyInsertSchemaCache.TryGetValue(cacheKey, cachedSchema) Then
                ' A copy is returned, so callers can change or dispose it without touching the
                ' cached table; a miss returns Nothing.
                Return cachedSchema.Copy()
            End If
        End SyncLock
        Return Nothing
    End Function

    Private Sub CacheLegacyInsertSchema(ByVal cacheKey As String, ByVal schemaRows As DataTable)
        ' Store a copy so later changes by the caller do not reach the cache.
        Dim cachedSchema = schemaRows.Copy()
        SyncLock LegacyInsertSchemaCacheGate
            Dim staleSchema As DataTable = Nothing
            ' A replaced table is disposed; since readers only ever received copies, no table
            ' already handed out is affected.
            If LegacyInsertSchemaCache.TryGetValue(cacheKey, staleSchema) Then staleSchema.Dispose()
            LegacyInsertSchemaCache(cacheKey) = cachedSchema
        End SyncLock
    End Sub


End Class
