' Wraps the base library's read calls and runs write statements with a single recovery retry. Each
' public read first passes the connection to SilaCompanyLinkState.GuardRead. It then either
' delegates straight to the base class or, when performance tracing is on, times the call and
' finds the first caller outside SilaDataAccess from the stack. The elapsed time, a row figure and
' that caller go to the slow-SQL trace. LocalSqlCommandWithRecovery opens its own connection from
' SQLconn's connection string and reports errors as returned text. It retries once, only after a
' full transaction log has been healed and the failed work rolled back.
Imports System.Reflection
Imports PrivaFen
Imports ZaldaTor.Core

Partial Public Class SilaDataAccess
    Inherits PrivaFen.MainLibalary.EvnolorLibalary

    Private NotInheritable Class InvoiceJournalFields
        Public Legacy As String
        Public Values As IEnumerable(Of KeyValuePair(Of String, Object))
    End Class

    Private NotInheritable Class InvoiceJournalKeyPrediction
        Public ReadOnly Items As New List(Of Long)()
        Public ReadOnly Accounts As New List(Of Long)()
    End Class

    ''' <summary>
    ''' Returns an empty string when the statement and any transaction succeed, otherwise a message.
    ''' Callers must test the returned text, since no exception escapes. protectRetry wraps each
    ''' attempt in a transaction, which is what allows the retry path below.
    ''' </summary>
    Private Function LocalSqlCommandWithRecovery(ByVal query As String, protectRetry As Boolean) As String
        Using connection As New SqlClient.SqlConnection(SQLconn.ConnectionString)
            connection.Open()

            ' At most two passes: attempt 0 runs normally, and attempt 1 is reached only through
            ' the Continue For after a successful log heal.
            For attempt As Integer = 0 To 1
                Dim usesTransaction = False
                Dim thread As SqlClient.SqlTransaction = Nothing
                Try
                    If protectRetry Then
                        thread = connection.BeginTransaction()
                    End If

                    Using sqlcmd As New SqlClient.SqlCommand(query, connection, thread)
                        ' Five-minute timeout, allowing long-running statements to finish.
                        sqlcmd.CommandTimeout = 300

                        sqlcmd.ExecuteNonQuery()
                        ' Set only after ExecuteNonQuery returns, so the retry test below can tell
                        ' a failure during execution from one that happened afterwards, such as in
                        ' Commit.
                        usesTransaction = True
                    End Using

                    If thread IsNot Nothing Then
                        thread.Commit()
                    End If

                    Return String.Empty
                Catch sqlEx As SqlClient.SqlException
                    ' Records whether the transaction was actually undone. A failed Rollback is
                    ' swallowed and leaves this False, which also blocks the retry.
                    Dim rolledBack As Boolean = False
                    If thread IsNot Nothing Then
                        Try
                            thread.Rollback()
                            rolledBack = True
                        Catch
                        End Try
                    End If

                    ' Only a full-log error is treated as recoverable; any other SQL error returns
                    ' its own message unchanged.
                    If Not SilaDatabaseRecoveryGuard.IsLogBackupFull(sqlEx) Then
                        Return sqlEx.Message
                    End If

                    ' A full-log failure on the second attempt is not healed again and returns the
                    ' fixed support message.
                    If attempt <> 0 Then
                        Return "تعذر إصلاح سجل قاعدة الشركة تلقائيًا. تواصل مع الدعم الفني؛ لا تكرر الحفظ قبل التحقق من نتيجته."
                    End If

                    ' The heal uses a separate connection string built from saved settings and the
                    ' module's access port. Any exception while building it or healing is
                    ' swallowed and counts as not recovered.
                    Dim recovered As Boolean = False
                    Try
                        Dim profile As New SilaStartupConnectionProfile(
                            My.Settings.server_name,
                            My.Settings.name_sa,
                            My.Settings.pas_sa,
                            My.Settings.Company_db,
                            False)
                        Dim recoveryConnectionString As String = SilaStartupConnectionDefaults.BuildCompanyConnectionString(
                            profile,
                            profile.CompanyDatabase,
                            Convert.ToString(TelvaBexModule.AccessPort))
                        recovered = SilaDatabaseRecoveryGuard.TryHealLogFull(connection, sqlEx, recoveryConnectionString)
                    Catch
                    End Try

                    If recovered Then
                        ' A successful heal is logged as diagnostics even when the retry is
                        ' refused below.
                        VelratoFailureDiagnostics.Capture(sqlEx, "Login.LogFullHealed", "", Nothing)
                    End If

                    ' Retries only when all conditions hold: first attempt, a transaction was used
                    ' and rolled back, the failure came before ExecuteNonQuery completed, and the
                    ' heal succeeded. For example, protectRetry False with a healed log still
                    ' returns the message, because there was no transaction to undo.
                    If attempt = 0 AndAlso protectRetry AndAlso rolledBack AndAlso Not usesTransaction AndAlso recovered Then
                        Continue For
                    End If

                    Return "تعذر إصلاح سجل قاعدة الشركة تلقائيًا. تواصل مع الدعم الفني؛ لا تكرر الحفظ قبل التحقق من نتيجته."
                Catch ex As Exception
                    If thread IsNot Nothing Then
                        Try
                            thread.Rollback()
                        Catch
                        End Try
                    End If
                    Return ex.Message
                Finally
                    If thread IsNot Nothing Then
                        thread.Dispose()
                    End If
                End Try
            Next
        End Using

        Return "تعذر إصلاح سجل قاعدة الشركة تلقائيًا. تواصل مع الدعم الفني؛ لا تكرر الحفظ قبل التحقق من نتيجته."
    End Function

    ''' <summary>
    ''' Walks the stack starting from this method's caller and returns Type.Method for the first
    ''' frame whose declaring type is not SilaDataAccess and whose name has no '$'. Returns an empty
    ''' string when no frame qualifies or stack inspection throws, so tracing cannot break the read.
    ''' </summary>
    Private Function ResolveDataAccessCallerName() As String
        Try
            Dim frames As StackFrame() = New System.Diagnostics.StackTrace(1, False).GetFrames()
            If frames Is Nothing Then
                Return ""
            End If

            For Each frame As StackFrame In frames
                Dim method As MethodBase = frame.GetMethod()
                If method Is Nothing Then
                    Continue For
                End If

                Dim declaringType As Type = method.DeclaringType
                If declaringType Is Nothing OrElse declaringType Is GetType(SilaDataAccess) Then
                    Continue For
                End If

                If declaringType.Name.IndexOf("$"c) >= 0 Then
                    Continue For
                End If

                Return declaringType.Name & "." & method.Name
            Next
        Catch
        End Try

        Return ""
    End Function

    Public Overloads Function GetDataTable(ByVal query As String) As DataTable
        ' The guard runs before the trace check, so it applies whether or not tracing is on.
        SilaCompanyLinkState.GuardRead(SQLconn)

        ' With tracing off, the base call runs directly and skips the cost of the stack walk and
        ' timing.
        If Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            Return MyBase.GetDataTable(query)
        End If

        Dim stopwatch As Stopwatch = Stopwatch.StartNew()
        Dim callerName As String = ResolveDataAccessCallerName()
        Dim result As DataTable = MyBase.GetDataTable(query)
        stopwatch.Stop()

        ' The row figure is the table's row count, or 0 when the base returns Nothing.
        SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow(
            "SilaDataAccess",
            stopwatch.ElapsedMilliseconds,
            If(result Is Nothing, 0L, CLng(result.Rows.Count)),
            callerName)

        Return result
    End Function

    Public Overloads Function GetValue(ByVal query As String, ByVal field As String) As String
        SilaCompanyLinkState.GuardRead(SQLconn)

        If Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            Return MyBase.GetValue(query, field)
        End If

        Dim stopwatch As Stopwatch = Stopwatch.StartNew()
        Dim callerName As String = ResolveDataAccessCallerName()
        Dim result As String = MyBase.GetValue(query, field)
        stopwatch.Stop()

        ' A single value has no row count, so a non-empty result is reported as 1 row and an empty
        ' or Nothing result as 0.
        SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow(
            "SilaDataAccess",
            stopwatch.ElapsedMilliseconds,
            If(String.IsNullOrEmpty(result), 0, 1),
            callerName)

        Return result
    End Function

    Public Overloads Function CheckRecordExsist(ByVal query As String) As Boolean
        SilaCompanyLinkState.GuardRead(SQLconn)

        If Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            Return MyBase.CheckRecordExsist(query)
        End If

        Dim stopwatch As Stopwatch = Stopwatch.StartNew()
        Dim callerName As String = ResolveDataAccessCallerName()
        Dim result As Boolean = MyBase.CheckRecordExsist(query)
        stopwatch.Stop()

        ' Existence is reported as one row when a record is found and zero otherwise.
        SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow(
            "SilaDataAccess",
            stopwatch.ElapsedMilliseconds,
            If(result, 1, 0),
            callerName)

        Return result
    End Function

    ''' <summary>
    ''' Same guarded, optionally timed wrapper for the table, column and value form.
    ''' criteriaIsString is passed through to the base unchanged.
    ''' </summary>
    Public Overloads Function CheckRecordExsist(ByVal tableName As String, ByVal criteriaName As String, ByVal criteriaValue As String, Optional criteriaIsString As Boolean = False) As Boolean
        SilaCompanyLinkState.GuardRead(SQLconn)

        If Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
            Return MyBase.CheckRecordExsist(tableName, criteriaName, criteriaValue, criteriaIsString)
        End If

        Dim stopwatch As Stopwatch = Stopwatch.StartNew()
        Dim callerName As String = ResolveDataAccessCallerName()
        Dim result As Boolean = MyBase.CheckRecordExsist(tableName, criteriaName, criteriaValue, criteriaIsString)
        stopwatch.Stop()

        SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow(
            "SilaDataAccess",
            stopwatch.ElapsedMilliseconds,
            If(result, 1, 0),
            callerName)

        Return result
    End Function

End Class
