' Runs SQL against the reporting database and returns the rows as DataTables, optionally on a
' per-thread connection string that a caller installs for the duration of a using block.
' BeginCapturedReportRead installs that string through a lease, and GetConnectionString prefers it
' over the schema catalog's default, so every query issued on that thread inside the block uses
' it. Inventory-movement queries get their table reference rewritten to a projection source and
' are validated first. The movement rows and an opening balance are then read in one serializable
' transaction.
Imports System.Threading
Imports System.Data.SqlClient

Public NotInheritable Class SilaSqlExecutor
    ''' <summary>
    ''' ThreadStatic gives each thread its own copy, so a source captured on one thread is invisible
    ''' to work running on another thread.
    ''' </summary>
    <ThreadStatic()>
    Private Shared _capturedReportSource As String

    ''' <summary>
    ''' Returns False when no source is set on this thread or it is blank; the out value is whatever
    ''' the field held either way.
    ''' </summary>
    Friend Shared Function TryCapturedReportSource(ByRef source As String) As Boolean
        source = _capturedReportSource
        Return Not String.IsNullOrWhiteSpace(source)
    End Function

    Friend Shared Function BeginCapturedReportRead(source As String) As IDisposable
        If String.IsNullOrWhiteSpace(source) Then Throw New ArgumentException("Captured report source required")
        Return New ReadLease(source)
    End Function

    ''' <summary>
    ''' Each lease remembers the value it replaced, so nested leases unwind correctly when disposed
    ''' innermost-first.
    ''' </summary>
    Private NotInheritable Class ReadLease
        Implements IDisposable
        Private ReadOnly Previous As String
        Private ReadOnly ThreadID As Integer
        Private disposed As Boolean
        Public Sub New(source As String)
            ThreadID = Thread.CurrentThread.ManagedThreadId
            Previous = _capturedReportSource
            _capturedReportSource = source
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If disposed Then Return
            ' Restoring on a different thread would overwrite that thread's own copy of the field
            ' and leave this thread's copy unrestored, so a cross-thread dispose is rejected
            ' before anything is marked disposed.
            If ThreadID <> Thread.CurrentThread.ManagedThreadId Then Throw New InvalidOperationException("Captured report source thread changed")
            disposed = True
            _capturedReportSource = Previous
        End Sub
    End Class
    Private Sub New()
    End Sub

    Friend Shared Function ExecuteInventoryMovement(sql As String, plan As SilaQueryPlan, logContext As SilaAiLogContext) As DataTable
        ' Only plans whose measure is item_movement (compared case-insensitively) are accepted.
        If plan Is Nothing OrElse Not String.Equals(plan.Measure, "item_movement", StringComparison.OrdinalIgnoreCase) Then Throw New InvalidOperationException("خطة حركة المخزون غير صالحة.")
        Using conn As New SqlConnection(GetConnectionString())
            conn.Open()
            ' The projection source, the movement rows and the opening balance are all read in
            ' this one serializable transaction, so the opening figure matches the rows returned.
            Using tx = conn.BeginTransaction(IsolationLevel.Serializable)
                Dim source = SilaInventoryEffectiveMovementProjection.ReadSource(conn, tx)
                Dim dt As New DataTable()
                Using cmd As New SqlCommand(InventorySql(sql, source, plan, logContext), conn, tx), da As New SqlDataAdapter(cmd)
                    cmd.CommandTimeout = 60
                    da.Fill(dt)
                End Using
                Dim opening As Decimal = 0D
                ' The opening balance is queried only when the range has a non-blank From;
                ' otherwise it stays 0.
                If plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) Then
                    Dim openingSql = SilaSqlAggregateBuilder.BuildItemMovementOpeningBalance(plan)
                    Using cmd As New SqlCommand(InventorySql(openingSql, source, plan, logContext), conn, tx)
                        cmd.CommandTimeout = 60
                        Dim scalar = cmd.ExecuteScalar()
                        ' A null or DBNull result aborts the whole call instead of silently
                        ' reporting 0.
                        If scalar Is Nothing OrElse IsDBNull(scalar) Then Throw New InvalidOperationException("تعذر تثبيت رصيد المخزون الافتتاحي.")
                        opening = Convert.ToDecimal(scalar, Globalization.CultureInfo.InvariantCulture)
                    End Using
                End If
                ' Callers read the opening balance from this extended property, not from a row.
                dt.ExtendedProperties("SilaNativeInventoryOpening") = opening
                tx.Commit()
                Return dt
            End Using
        End Using
    End Function

    Private Shared Function InventorySql(sql As String, source As String, plan As SilaQueryPlan, logContext As SilaAiLogContext) As String
        ' The marker must occur exactly once: for example, first index 10 and last index 80 means
        ' two occurrences and the SQL is rejected, so Replace below swaps in exactly one table
        ' reference.
        If String.IsNullOrEmpty(sql) OrElse sql.IndexOf("FROM TblFatoraHaraka h", StringComparison.Ordinal) < 0 OrElse sql.IndexOf("FROM TblFatoraHaraka h", StringComparison.Ordinal) <> sql.LastIndexOf("FROM TblFatoraHaraka h", StringComparison.Ordinal) Then Throw New InvalidOperationException("مصدر حركة المخزون غير موثق.")
        Return SilaSqlValidator.PrepareAndValidate(sql.Replace("FROM TblFatoraHaraka h", "FROM " & source & " h"), plan, logContext)
    End Function

    Public Shared Function GetConnectionString() As String
        Dim captured As String = _capturedReportSource

        If Not String.IsNullOrWhiteSpace(captured) Then
            Return captured
        End If
        Return SilaSchemaCatalog.GetConnectionString()
    End Function

    Public Shared Function Execute(sql As String, Optional logContext As SilaAiLogContext = Nothing) As DataTable
        Return ExecuteLookup(sql, Nothing, logContext)
    End Function

    ''' <summary>
    ''' A SqlParameter can belong to only one command's collection, so parameters passed here should
    ''' not be reused in another command. Null entries in the sequence are skipped.
    ''' </summary>
    Public Shared Function ExecuteLookup(sql As String, parameters As IEnumerable(Of SqlParameter), Optional logContext As SilaAiLogContext = Nothing) As DataTable
        SilaAiRuntimeLogger.MarkStage(logContext, "execution")
        Dim dt As New DataTable()
        Dim sw As Stopwatch = Stopwatch.StartNew()

        Try
            Dim conn As String = GetConnectionString()
            If String.IsNullOrWhiteSpace(conn) Then
                Throw New Exception("تعذر قراءة اتصال قاعدة البيانات.")
            End If

            Using sqlConnection As New SqlConnection(conn)
                sqlConnection.Open()
                Using tx = sqlConnection.BeginTransaction(IsolationLevel.Serializable)
                    Using cmd As New SqlCommand(sql, sqlConnection, tx)
                        cmd.CommandTimeout = 30

                        If parameters IsNot Nothing Then
                            For Each param In parameters
                                If param IsNot Nothing Then
                                    cmd.Parameters.Add(param)
                                End If
                            Next
                        End If

                        Using da As New SqlDataAdapter(cmd)
                            da.Fill(dt)
                        End Using
                        tx.Commit()
                    End Using
                End Using
            End Using

            sw.Stop()
            Return dt
        Catch ex As Exception
            sw.Stop()
            If logContext IsNot Nothing Then
                logContext.ExecutionTimeMs = CLng(sw.Elapsed.TotalMilliseconds)
                logContext.RowCount = 0
            End If
            Throw
        End Try
    End Function
End Class
