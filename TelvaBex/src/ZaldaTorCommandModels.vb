' Plain data classes for command tickets, a poll response carrying its ticket list, and a command
' outcome with any attached result files, plus a factory for failure outcomes whose JSON text is
' built with ZaldaTorCommandJson.Escape.
Imports System
Imports System.Collections.Generic

Public NotInheritable Class ZaldaTorCommandTicket
    Public Property CommandGuid As Guid
    Public Property Kind As String = ""
    Public Property PayloadJson As String = "{}"
    Public Property Elevated As Boolean
    Public Property ExpiresUtc As DateTime
    Public Property Signature() As Byte()
    Public Property TicketId As Long?
    Public Property CustomerId As Long
    Public Property TargetDeviceId As Long?
    Public Property RequestedUtc As DateTime
End Class

Public NotInheritable Class ZaldaTorCommandPollResult
    Public Property ResultCode As String = ""
    Public Property Commands As New List(Of ZaldaTorCommandTicket)()
End Class

Public NotInheritable Class ZaldaTorResultFile
    Public Property FileName As String
    Public Property Content() As Byte()
End Class

Public NotInheritable Class ZaldaTorCommandResult
    Public Property Succeeded As Boolean
    Public Property ResultJson As String = "{}"
    Public Property Files As New List(Of ZaldaTorResultFile)()

    ''' <summary>
    ''' Produces {"error":"code"} and adds "detail" only when it is non-empty, so Failure("x") gives
    ''' {"error":"x"}; a null code is written as an empty string.
    ''' </summary>
    Public Shared Function Failure(errorCode As String, Optional detail As String = Nothing) As ZaldaTorCommandResult
        Dim json As New System.Text.StringBuilder()
        json.Append("{""error"":""").Append(ZaldaTorCommandJson.Escape(errorCode)).Append("""")
        If Not String.IsNullOrEmpty(detail) Then
            json.Append(",""detail"":""").Append(ZaldaTorCommandJson.Escape(detail)).Append("""")
        End If
        json.Append("}")
        Return New ZaldaTorCommandResult() With {.Succeeded = False, .ResultJson = json.ToString()}
    End Function
End Class
