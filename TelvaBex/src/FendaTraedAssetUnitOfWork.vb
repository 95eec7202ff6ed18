' Runs fixed-asset work inside one serializable SQL Server transaction per thread, so that the
' queries, identity inserts and history captures an operation issues share one connection. RunText
' or RunPost opens the transaction when none is active, keeps it in a thread-static slot, runs the
' operation, and commits only if the result signals success and no nested call recorded a failure.
' Nested calls on the same thread join the open transaction instead of starting another. Execute,
' Value, Exists, InsertIdentity and, inside a transaction, Query reach the database through
' Command, which binds each command to that transaction. History entries captured during the
' operation are written after commit on a background task.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Friend NotInheritable Class FendaTraedAssetUnitOfWork
    Implements IDisposable

    ''' <summary>
    ''' Holds at most one active unit per thread, so an operation called from inside another on the
    ''' same thread joins the outer transaction.
    ''' </summary>
    <ThreadStatic> Private Shared _current As FendaTraedAssetUnitOfWork
    Private ReadOnly _connection As SqlConnection
    Private ReadOnly _transaction As SqlTransaction
    Private ReadOnly _history As New List(Of VelratoUserHistoryBatchEntry)
    Private ReadOnly _connectionString As String
    Private _commitAttempted As Boolean
    Private _committed As Boolean
    ''' <summary>
    ''' Set by a nested RunText or RunPost that caught an error, so the outer operation refuses to
    ''' commit even when its own result reports success.
    ''' </summary>
    Private _failure As String

    Private Sub New(connectionString As String)
        _connectionString = connectionString
        _connection = New SqlConnection(connectionString)
        Try
            _connection.Open()
            _transaction = _connection.BeginTransaction(IsolationLevel.Serializable)
        Catch
            _connection.Dispose()
            Throw
        End Try
    End Sub

    Friend Shared ReadOnly Property IsActive As Boolean
        Get
            Return _current IsNot Nothing
        End Get
    End Property

    Friend Shared ReadOnly Property Connection As SqlConnection
        Get
            Return RequireCurrent()._connection
        End Get
    End Property

    Friend Shared ReadOnly Property Transaction As SqlTransaction
        Get
            Return RequireCurrent()._transaction
        End Get
    End Property

    Private Shared Function RequireCurrent() As FendaTraedAssetUnitOfWork
        If _current Is Nothing Then Throw New InvalidOperationException("لا توجد معاملة أصول نشطة.")
        ' Rejects use if OBJ.SQLconn has been pointed at a different connection string since the
        ' transaction began, so work is never split across two databases.
        If Not String.Equals(_current._connectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("تغير اتصال الشركة أثناء العملية؛ تم إيقاف حفظ الأصول.")
        End If
        Return _current
    End Function

    Private Shared Function ExecuteOwned(Of T)(operation As Func(Of T),
                                               succeeded As Func(Of T, Boolean),
                                               message As Func(Of T, String)) As T
        ' When a transaction is already active the operation simply runs inside it; success checks
        ' and commit are left to the outermost caller.
        If IsActive Then Return operation()
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(False) Then Throw New InvalidOperationException("لم يتم تجهيز جداول الأصول الثابتة.")
        Using uow = New FendaTraedAssetUnitOfWork(OBJ.SQLconn.ConnectionString)
            _current = uow
            Try
                Dim result = operation()
                If Not succeeded(result) Then Throw New InvalidOperationException(message(result))
                If Not String.IsNullOrEmpty(uow._failure) Then Throw New InvalidOperationException(uow._failure)
                ' The flag is set before Commit so that a Commit that throws can be told apart
                ' from a failure earlier in the operation.
                uow._commitAttempted = True
                uow._transaction.Commit()
                uow._committed = True
                uow.PublishHistory()
                Return result
            Catch ex As Exception
                ' Commit was attempted but not confirmed, so the outcome on the server is unknown;
                ' the wrapped error warns that the data may already be saved.
                If uow._commitAttempted AndAlso Not uow._committed Then
                    Throw New InvalidOperationException("تعذر تأكيد اعتماد معاملة الأصول. قد تكون العملية حُفظت؛ تحقق من المستندات قبل تكرارها. لم تُعد المحاولة تلقائياً.", ex)
                End If
                Throw
            Finally
                ' Clears the slot before the Using block disposes the unit, which rolls back
                ' whenever _committed is still False.
                _current = Nothing
            End Try
        End Using
    End Function

    Friend Shared Function RunText(operation As Func(Of String)) As String
        Try
            ' An empty or whitespace string means success; any other text is treated as the error
            ' message. For example Execute returns "", which commits, while an operation returning
            ' "Missing account" rolls back and returns that text.
            Return ExecuteOwned(operation, Function(value) String.IsNullOrWhiteSpace(value), Function(value) value)
        Catch ex As Exception
            ' Only reached with _current set when this call was nested, since ExecuteOwned clears
            ' the slot for an outermost call; marking the outer unit makes it roll back later.
            If _current IsNot Nothing Then _current._failure = ex.Message
            Return ex.Message
        End Try
    End Function

    Friend Shared Function RunPost(operation As Func(Of FendaTraedAssetPostResult)) As FendaTraedAssetPostResult
        Try
            Return ExecuteOwned(operation,
                                Function(value) value IsNot Nothing AndAlso value.Success,
                                Function(value) If(value Is Nothing, "لم تكتمل عملية الأصول.", value.ErrorMessage))
        Catch ex As Exception
            If _current IsNot Nothing Then _current._failure = ex.Message
            Return New FendaTraedAssetPostResult With {.Success = False, .ErrorMessage = ex.Message}
        End Try
    End Function
    Private Shared Function Command(sql As String, parameters As SqlParameter()) As SqlCommand
        Dim owner = RequireCurrent()
        Dim cmd = New SqlCommand(sql, owner._connection, owner._transaction)
        ' Allows up to 300 seconds per command.
        cmd.CommandTimeout = 300
        If parameters IsNot Nothing AndAlso parameters.Length > 0 Then cmd.Parameters.AddRange(parameters)
        Return cmd
    End Function

    Friend Shared Function Execute(sql As String) As String
        Using cmd = Command(sql, Nothing)
            cmd.ExecuteNonQuery()
        End Using
        Return ""
    End Function

    Friend Shared Function Query(sql As String) As DataTable
        ' Outside a unit of work, reads go through OBJ.GetDataTable rather than requiring a
        ' transaction.
        If Not IsActive Then Return OBJ.GetDataTable(sql)
        Using cmd = Command(sql, Nothing)
            Using adapter = New SqlDataAdapter(cmd)
                Dim table = New DataTable()
                adapter.Fill(table)
                Return table
            End Using
        End Using
    End Function

    Friend Shared Function Value(sql As String, column As String) As Object
        Using table = Query(sql)
            ' Returns Nothing when the query yields no rows; only the first row is read.
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing
            Return table.Rows(0)(column)
        End Using
    End Function

    Friend Shared Function Exists(sql As String) As Boolean
        Using table = Query(sql)
            Return table IsNot Nothing AndAlso table.Rows.Count > 0
        End Using
    End Function

    Friend Shared Function InsertIdentity(insertSql As String, identityColumn As String, ByVal ParamArray parameters As SqlParameter()) As Long
        If Not Regex.IsMatch(identityColumn, "^[A-Za-z_][A-Za-z0-9_]*$") Then Throw New ArgumentException("Invalid identity column.")
        Dim columnListPattern = New Regex("\)\s+(VALUES|SELECT)\b", RegexOptions.IgnoreCase)
        If Not columnListPattern.IsMatch(insertSql) Then Throw New ArgumentException("Identity insert must specify a column list.")
        ' Rewrites the first ") VALUES" or ") SELECT" to emit the new key into a table variable.
        ' For example "INSERT INTO T (A) VALUES (@a)" with column ID becomes "INSERT INTO T (A)
        ' OUTPUT INSERTED.[ID] INTO @silaAssetIds(ID) VALUES (@a)", followed by a SELECT of that
        ' ID. Using OUTPUT INTO rather than a bare OUTPUT is also accepted by SQL Server on tables
        ' that have triggers.
        Dim sql = "DECLARE @silaAssetIds TABLE (ID bigint NOT NULL);" & vbCrLf & columnListPattern.Replace(insertSql, ") OUTPUT INSERTED.[" & identityColumn & "] INTO @silaAssetIds(ID) $1", 1) & "; SELECT ID FROM @silaAssetIds;"
        Using cmd = Command(sql, parameters)
            Dim value = cmd.ExecuteScalar()
            ' A missing, null, zero or negative key is treated as a failed insert.
            If value Is Nothing OrElse Convert.IsDBNull(value) OrElse Convert.ToInt64(value) <= 0 Then
                Throw New InvalidOperationException("لم يتم حفظ السجل أو استرجاع رقمه من عملية الإدراج.")
            End If
            Return Convert.ToInt64(value)
        End Using
    End Function

    Friend Shared Sub CaptureHistory(documentType As Long, documentId As Long, movementType As String, description As String)
        ' Entries are only buffered here; they are written after a successful commit and dropped
        ' on rollback.
        RequireCurrent()._history.Add(CaptureUserHistoryEntry(documentType, documentId, movementType, description))
    End Sub

    Private Sub PublishHistory()
        If _history.Count = 0 Then Return
        ' Copies the entries so the background task does not read the list itself.
        Dim entries = _history.ToArray()
        Dim connectionString = _connectionString
        Try
            ' Writes on a separate data-access object and connection after commit; any error there
            ' is swallowed, so it cannot change the result of the committed operation.
            Task.Run(Sub()
                         Dim data = New SilaDataAccess()
                         Try
                             data.SQLconn.ConnectionString = connectionString
                             data.AddUserHistoryRows(entries)
                         Catch
                         Finally
                             data.SQLconn.Dispose()
                         End Try
                     End Sub)
        Catch
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Rolls back any uncommitted work, ignoring rollback errors so that the transaction and
        ' connection are still released.
        If Not _committed Then
            Try
                _transaction.Rollback()
            Catch
            End Try
        End If
        _transaction.Dispose()
        _connection.Dispose()
    End Sub
End Class
