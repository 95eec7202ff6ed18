' Runs one scalar query on a background task while the calling thread polls for it. The caller
' waits up to the connect timeout plus the command timeout plus two seconds, in 100 ms steps, and
' leaves early when the token is cancelled. If the task has not finished by then, a fresh result
' is returned and the task keeps running. Its later writes go only to the original result object,
' which is then no longer returned.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Data.SqlClient

''' <summary>النسخة الحقيقية: اتصال SqlClient المباشر القصير وأمر القيمة الواحدة.
''' ‏نُغلف الاتصال في مهمة على خيط خلفي بمهلة.</summary>
Friend NotInheritable Class LocalEngineRealSqlProbe
    Implements ILocalEngineSqlProbe

    Public Function Query(connectionString As String,
                          commandText As String,
                          connectTimeoutSeconds As Integer,
                          commandTimeoutSeconds As Integer,
                          token As Threading.CancellationToken) As LocalEngineSqlResult _
        Implements ILocalEngineSqlProbe.Query
        Dim result As New LocalEngineSqlResult()
        Dim worker = Threading.Tasks.Task.Run(
            Sub()
                Try
                    ' Pooling is turned off so each probe opens and closes a real connection, and
                    ' the given connect timeout replaces any value in the string.
                    Dim csb As New SqlConnectionStringBuilder(connectionString) With {
                        .ConnectTimeout = connectTimeoutSeconds,
                        .Pooling = False}
                    Using connection As New SqlConnection(csb.ConnectionString)
                        connection.Open()
                        ' Connected is set as soon as Open succeeds, so a later command failure
                        ' still reports Connected together with an error message.
                        result.Connected = True
                        Using command As SqlCommand = connection.CreateCommand()
                            command.CommandText = commandText
                            command.CommandTimeout = commandTimeoutSeconds
                            Dim value = command.ExecuteScalar()
                            ' A null or DBNull scalar becomes an empty string. Other values are
                            ' converted with the invariant culture.
                            result.Value = If(value Is Nothing OrElse value Is DBNull.Value, "",
                                              System.Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                        End Using
                    End Using
                Catch ex As SqlException
                    result.ErrorNumber = ex.Number
                    ' Only error number -2 sets TimedOut. Every SqlException records its number in
                    ' both ErrorNumber and Message.
                    result.TimedOut = (ex.Number = -2)
                    result.Message = "SqlException " & ex.Number.ToString(Globalization.CultureInfo.InvariantCulture)
                Catch ex As InvalidOperationException
                    result.Message = ex.GetType().Name
                Catch ex As ArgumentException
                    result.Message = ex.GetType().Name
                Catch ex As Win32Exception
                    result.Message = ex.GetType().Name
                End Try
            End Sub)
        ' For example, a 5-second connect timeout and a 10-second command timeout give (5 + 10 +
        ' 2) * 1000 = 17000 ms.
        Dim deadlineMs As Integer = (connectTimeoutSeconds + commandTimeoutSeconds + 2) * 1000
        Dim waited As Integer = 0
        Do While waited < deadlineMs AndAlso Not worker.IsCompleted
            If token.IsCancellationRequested Then Exit Do
            worker.Wait(100)
            ' The counter grows by 100 per pass even if Wait returns early, so it counts polls
            ' rather than measured elapsed time.
            waited += 100
        Loop
        If Not worker.IsCompleted Then
            ' When cancellation ends the wait, TimedOut is false. When the deadline passes,
            ' TimedOut is true. Both cases carry the same message.
            Return New LocalEngineSqlResult() With {.TimedOut = Not token.IsCancellationRequested, .Message = "no answer in time"}
        End If
        Return result
    End Function
End Class
