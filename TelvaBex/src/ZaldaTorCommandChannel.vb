' Talks to two stored procedures of the support database over a connection opened and disposed
' within each call, so no state is shared between calls. Both calls start from IdentityCommand,
' which adds the device identity parameters, then add their own parameters, open the connection
' and read a first row holding ResultCode. Polling goes on to read an optional second result set
' of command rows into tickets. Completion reads only the single ResultCode row. Interpreting the
' returned code is left to the caller.
Imports System.Data.SqlClient

' The service's support agent polls and completes its commands through this channel.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("TelvaBex.Service")>

''' <summary>
''' The support command endpoint of the support database (cw schema, like the diagnostics and
''' update endpoints): a device asks for its pending commands and reports how each one ended. It
''' identifies itself by app code, activation code and fingerprint; no access token is sent.
''' </summary>
Friend NotInheritable Class ZaldaTorCommandChannel

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The first result holds ResultCode; the second, when present, one row per command. Elevated
    ''' commands are offered only when canElevate is set.
    ''' </summary>
    Friend Shared Function PollSupportCommands(connectionString As String, appCode As String, activationCode As String, deviceFingerprint As String,
                                               canElevate As Boolean, maxCommands As Integer) As ZaldaTorCommandPollResult
        ' The command is created on the unopened connection, and both are disposed when the Using
        ' block ends, including when reading throws.
        Using connection As New SqlConnection(connectionString),
              command = IdentityCommand(connection, "cw.usp_PollSupportCommands", appCode, activationCode, deviceFingerprint)
            command.Parameters.Add("@CanElevate", SqlDbType.Bit).Value = canElevate
            ' A zero or negative limit is raised to one, so a maxCommands of 0 or -5 still asks
            ' for 1 command.
            command.Parameters.Add("@MaxCommands", SqlDbType.Int).Value = Math.Max(1, maxCommands)
            connection.Open()
            Dim result As New ZaldaTorCommandPollResult()
            Using reader = command.ExecuteReader()
                ' An empty first result set raises an exception instead of returning a blank code.
                If Not reader.Read() Then Throw New InvalidOperationException("The command endpoint did not return a result.")
                result.ResultCode = Convert.ToString(reader("ResultCode"))
                ' When the procedure returns only the ResultCode set, NextResult is False and
                ' Commands stays empty.
                If reader.NextResult() Then
                    While reader.Read()
                        ' PayloadJson, Signature, TicketId and TargetDeviceId accept DBNull,
                        ' becoming "{}" or Nothing. The other columns are converted without a null
                        ' check, so a DBNull there makes Convert throw.
                        result.Commands.Add(New ZaldaTorCommandTicket() With {
                            .CommandGuid = reader.GetGuid(reader.GetOrdinal("CommandGuid")),
                            .Kind = Convert.ToString(reader("Kind")),
                            .PayloadJson = If(IsDBNull(reader("PayloadJson")), "{}", Convert.ToString(reader("PayloadJson"))),
                            .Elevated = Convert.ToBoolean(reader("Elevated")),
                            .ExpiresUtc = Convert.ToDateTime(reader("ExpiresUtc")),
                            .Signature = If(IsDBNull(reader("Signature")), Nothing, CType(reader("Signature"), Byte())),
                            .TicketId = If(IsDBNull(reader("TicketId")), CType(Nothing, Long?), Convert.ToInt64(reader("TicketId"))),
                            .CustomerId = Convert.ToInt64(reader("CustomerId")),
                            .TargetDeviceId = If(IsDBNull(reader("TargetDeviceId")), CType(Nothing, Long?), Convert.ToInt64(reader("TargetDeviceId"))),
                            .RequestedUtc = Convert.ToDateTime(reader("RequestedUtc"))})
                    End While
                End If
            End Using
            Return result
        End Using
    End Function

    ''' <summary>Reports one command's outcome and returns the endpoint's ResultCode.</summary>
    Friend Shared Function CompleteSupportCommand(connectionString As String, appCode As String, activationCode As String, deviceFingerprint As String,
                                                  commandGuid As Guid, succeeded As Boolean, resultJson As String, resultAttachmentIds As String) As String
        Using connection As New SqlConnection(connectionString),
              command = IdentityCommand(connection, "cw.usp_CompleteSupportCommand", appCode, activationCode, deviceFingerprint)
            command.Parameters.Add("@CommandGuid", SqlDbType.UniqueIdentifier).Value = commandGuid
            command.Parameters.Add("@Succeeded", SqlDbType.Bit).Value = succeeded
            ' A size of -1 sends nvarchar(max). A null result is sent as "{}", the same default
            ' polling uses for a missing payload.
            command.Parameters.Add("@ResultJson", SqlDbType.NVarChar, -1).Value = If(resultJson, "{}")
            ' Attachment ids are limited to 4000 characters, and a null is sent as an empty
            ' string.
            command.Parameters.Add("@ResultAttachmentIds", SqlDbType.NVarChar, 4000).Value = If(resultAttachmentIds, String.Empty)
            connection.Open()
            ' Only the first row's ResultCode is read, so SingleRow lets the provider stop after
            ' that row.
            Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                If Not reader.Read() Then Throw New InvalidOperationException("The command endpoint did not return a result.")
                Return Convert.ToString(reader("ResultCode"))
            End Using
        End Using
    End Function

    Private Shared Function IdentityCommand(connection As SqlConnection, procedure As String, appCode As String, activationCode As String, deviceFingerprint As String) As SqlCommand
        ' The 12-second timeout is shorter than the 30-second SqlCommand default; a slow endpoint
        ' raises a SqlException to the caller.
        Dim command As New SqlCommand(procedure, connection) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 12}
        ' A null identity value is sent as an empty string rather than DBNull, and the sizes of
        ' 50, 75 and 200 bound each value.
        command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = If(appCode, String.Empty)
        command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = If(activationCode, String.Empty)
        command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = If(deviceFingerprint, String.Empty)
        Return command
    End Function
End Class
