' Runs a shift-close SQL batch and turns its outcome into a SilaShiftCloseResult.
' ExecuteShiftCloseCommandAsync runs the batch on its own connection. A SQL error classed as a
' connection failure, or any non-SQL exception, leaves it unclear whether the batch committed, so
' control passes to VerifyShiftCloseStateAsync, which reads the shift's status back on a fresh
' connection. Other SQL errors are mapped straight to an already-closed or failure result with no
' re-check. Both methods take the connection string from TelvaBexModule.OBJ.SQLconn and log
' timings and errors to Trace.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Threading.Tasks

Partial Public Module SilaShiftService

    Private Async Function ExecuteShiftCloseCommandAsync(sql As String, shiftID As Long) As Task(Of SilaShiftCloseResult)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        ' Set by both catch blocks when the batch may have committed before the error surfaced; it
        ' decides whether the status check below runs.
        Dim possiblyCommitted As Boolean = False
        ' Stays 0 when the doubt comes from a non-SQL exception; it is passed on only so the
        ' verification can log it.
        Dim originalSqlNumber As Integer = 0

        Try
            Dim conString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Using conMoves As New SqlClient.SqlConnection(conString)
                Await conMoves.OpenAsync().ConfigureAwait(False)
                Using Com As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conMoves)
                    ' The whole close runs as one command, so this 120-second limit covers the
                    ' entire batch.
                    Com.CommandTimeout = 120
                    Await Com.ExecuteNonQueryAsync().ConfigureAwait(False)
                End Using
            End Using
            Trace.WriteLine("Shift close completed. ShiftID=" & shiftID.ToString() & "; elapsedMs=" & watch.ElapsedMilliseconds.ToString())
            Return SilaShiftCloseResult.Success(shiftID, "")
        Catch ex As SqlClient.SqlException
            ' This number drives the mapping below, while ex.Number is logged beside it.
            Dim number As Integer = GetShiftCloseSqlErrorNumber(ex)
            Trace.WriteLine("Shift close SQL failed. ShiftID=" & shiftID.ToString() & "; elapsedMs=" & watch.ElapsedMilliseconds.ToString() &
                            "; number=" & number.ToString() & "; providerNumber=" & ex.Number.ToString() & "; " & ex.ToString())

            If IsShiftCloseConnectionFailure(ex) Then
                possiblyCommitted = True
                originalSqlNumber = ex.Number
            Else
                ' 50000 is the number SQL Server gives to errors raised with a custom message
                ' text, so the message text is matched to choose the result.
                If number = 50000 Then
                    ' Any of these three fragments means the shift was already closed by another
                    ' run, which is reported as AlreadyClosed rather than Failure.
                    If ex.Message.Contains("مقفلة بالفعل") OrElse ex.Message.Contains("لم تعد متاحة للإقفال") OrElse ex.Message.Contains("لم يتم إقفال الوردية") Then
                        Return New SilaShiftCloseResult() With {.Outcome = SilaShiftCloseOutcome.AlreadyClosed,
                                                                 .Message = "هذه الوردية مقفلة بالفعل أو أُقفلت من جهاز آخر.",
                                                                 .ShiftID = shiftID}
                    End If
                    If ex.Message.Contains("لا يوجد دفتر قيد مالي") Then
                        Return SilaShiftCloseResult.Failure(shiftID, "لا يوجد دفتر قيد مالي لإنشاء تسوية الوردية.")
                    End If
                    Return SilaShiftCloseResult.Failure(shiftID, "تعذر إقفال الوردية بسبب خطأ في بيانات التسوية. لم يتم حفظ أي جزء من الإقفال.")
                End If
                Return SilaShiftCloseResult.Failure(shiftID, "تعذر إقفال الوردية بسبب خطأ في قاعدة البيانات (رقم " & number.ToString() & "). لم يتم حفظ أي جزء من الإقفال.")
            End If
        Catch ex As Exception
            Trace.WriteLine("Shift close failed. ShiftID=" & shiftID.ToString() & "; elapsedMs=" & watch.ElapsedMilliseconds.ToString() & "; " & ex.ToString())
            possiblyCommitted = True
        End Try

        ' Both paths that set the flag end here, since every SQL error path that leaves it False
        ' has already returned.
        If possiblyCommitted Then
            Return Await VerifyShiftCloseStateAsync(shiftID, originalSqlNumber).ConfigureAwait(False)
        End If

        Return SilaShiftCloseResult.Failure(shiftID, "تعذر إكمال إقفال الوردية.")
    End Function

    Private Async Function VerifyShiftCloseStateAsync(shiftID As Long, sqlErrorNumber As Integer) As Task(Of SilaShiftCloseResult)
        Try
            Dim conString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Using conMoves As New SqlClient.SqlConnection(conString)
                Await conMoves.OpenAsync().ConfigureAwait(False)
                Using Com As SqlClient.SqlCommand = New SqlClient.SqlCommand("SELECT ShiftStatus FROM TblUserShift WHERE ShiftID=@ShiftID", conMoves)
                    ' A short timeout is enough, as this only reads one status value.
                    Com.CommandTimeout = 15
                    Com.Parameters.Add("@ShiftID", SqlDbType.BigInt).Value = shiftID
                    Dim status As Object = Await Com.ExecuteScalarAsync().ConfigureAwait(False)
                    If status IsNot Nothing AndAlso status IsNot DBNull.Value Then
                        ' Any non-zero ShiftStatus counts as closed; zero means the batch did not
                        ' commit, so the failure result invites a retry.
                        If Convert.ToInt32(status) <> 0 Then
                            Return SilaShiftCloseResult.Success(shiftID, "تم إقفال الوردية، وتم التحقق من النتيجة بعد انقطاع الاتصال.")
                        End If

                        Return SilaShiftCloseResult.Failure(shiftID,
                            "تعذر إكمال إقفال الوردية خلال المهلة. لم تُقفل الوردية ويمكن إعادة المحاولة بعد التأكد من اتصال الشبكة.")
                    End If
                End Using
            End Using
        Catch ex As Exception
            Trace.WriteLine("Shift close verification failed. ShiftID=" & shiftID.ToString() & "; originalNumber=" & sqlErrorNumber.ToString() & "; " & ex.ToString())
        End Try

        ' Reached when no row matches (ExecuteScalarAsync gives Nothing), the status is NULL, or
        ' the check itself throws; Unknown lets the caller tell an unconfirmed close apart from
        ' one known not to have happened.
        Return New SilaShiftCloseResult() With {
            .Outcome = SilaShiftCloseOutcome.Unknown,
            .Message = "انقطع الاتصال وتعذر التحقق من نتيجة إقفال الوردية. حدّث حالة الوردية قبل إعادة الإقفال حتى لا تتكرر التسويات.",
            .ShiftID = shiftID}
    End Function

End Module
