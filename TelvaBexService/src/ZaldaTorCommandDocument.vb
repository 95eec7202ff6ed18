' Defines the command tickets, poll results and command results the service passes around, plus a
' small hand-written JSON writer for result bodies. Failure and Builder both route keys and string
' values through Escape and Quote, so every string is emitted quoted and escaped. Numbers use the
' invariant culture and booleans become lower-case literals. A Builder collects "key":value pairs
' in call order until ToJson closes it.
Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.Text

Public NotInheritable Class ZaldaTorCommandTicket

    Public Property CommandGuid As Guid

    Public Property Kind As String = ""

    Public Property PayloadJson As String = "{}"

    Public Property Elevated As Boolean

    Public Property ExpiresUtc As Date

    Public Property Signature As Byte()

    Public Property TicketId As Long?

    Public Property CustomerId As Long

    Public Property TargetDeviceId As Long?

    Public Property RequestedUtc As Date

End Class

Public NotInheritable Class ZaldaTorCommandPollResult

    Public Property ResultCode As String = ""

    Public Property Commands As New List(Of ZaldaTorCommandTicket)

End Class

Public NotInheritable Class ZaldaTorResultFile

    Public Property FileName As String

    Public Property Content As Byte()

End Class

Public NotInheritable Class ZaldaTorCommandResult

    Public Property Succeeded As Boolean

    Public Property ResultJson As String = "{}"

    Public Property Files As New List(Of ZaldaTorResultFile)

    ''' <summary>
    ''' Builds {"error":"code"} and appends a "detail" member only when detail is non-empty, so
    ''' Failure("busy") gives {"error":"busy"}. Succeeded is False and Files stays empty.
    ''' </summary>
    Public Shared Function Failure(errorCode As String, Optional detail As String = Nothing) As ZaldaTorCommandResult

        Dim sb As New StringBuilder()
        sb.Append("{""error"":""").Append(ZaldaTorCommandJson.Escape(errorCode)).Append("""")
        If Not String.IsNullOrEmpty(detail) Then sb.Append(",""detail"":""").Append(ZaldaTorCommandJson.Escape(detail)).Append("""")
        sb.Append("}")

        Return New ZaldaTorCommandResult With {.Succeeded = False, .ResultJson = sb.ToString()}

    End Function

End Class

''' <summary>Minimal JSON result builder — avoids depending on a serializer contract for result shapes.</summary>
Public NotInheritable Class ZaldaTorCommandJson

    Private Sub New()
    End Sub

    Public Shared Function Escape(value As String) As String

        ' Nothing is treated as an empty string, so Quote(Nothing) yields "" instead of throwing.
        Dim text = If(value, String.Empty)
        Dim sb As New StringBuilder(text.Length + 8)
        For Each ch In text
            Select Case ch
                Case """"c : sb.Append("\""")
                Case "\"c : sb.Append("\\")
                Case ControlChars.Cr : sb.Append("\r")
                Case ControlChars.Lf : sb.Append("\n")
                Case ControlChars.Tab : sb.Append("\t")
                Case Else
                    If Char.IsControl(ch) Then
                        sb.Append("\u").Append(AscW(ch).ToString("x4", CultureInfo.InvariantCulture))
                    Else
                        sb.Append(ch)
                    End If
            End Select
        Next
        Return sb.ToString()

    End Function

    Public Shared Function Quote(value As String) As String
        Return """" & Escape(value) & """"
    End Function

    ''' <summary>
    ''' Pairs are appended in call order without checking for repeated keys, so adding the same key
    ''' twice emits it twice. After ToJson, any Add throws InvalidOperationException, but ToJson
    ''' itself may be called again and returns the same text.
    ''' </summary>
    Public Class Builder

        Private ReadOnly _parts As New List(Of String)
        Private _closed As Boolean

        Public Function Add(key As String, value As String) As Builder

            Return AddRaw(key, Quote(value))

        End Function

        Public Function Add(key As String, value As Integer) As Builder

            Return AddRaw(key, value.ToString(CultureInfo.InvariantCulture))

        End Function

        Public Function Add(key As String, value As Long) As Builder

            Return AddRaw(key, value.ToString(CultureInfo.InvariantCulture))

        End Function

        Public Function Add(key As String, value As Boolean) As Builder

            Return AddRaw(key, If(value, "true", "false"))

        End Function

        ''' <summary>
        ''' The value is inserted verbatim, so the caller must pass text that is already valid JSON.
        ''' Only the key is quoted.
        ''' </summary>
        Public Function AddRaw(key As String, rawJson As String) As Builder

            If _closed Then Throw New InvalidOperationException("The result JSON was already closed.")
            _parts.Add(Quote(key) & ":" & rawJson)
            Return Me

        End Function

        Public Function AddList(key As String, values As IEnumerable(Of String)) As Builder

            Dim sb As New StringBuilder()
            sb.Append("[")
            Dim first = True
            ' A Nothing sequence becomes [], and a Nothing element becomes "". For example,
            ' {"a","b"} is written as ["a","b"].
            For Each value In If(values, New String() {})
                If Not first Then sb.Append(",")
                first = False
                sb.Append(Quote(value))
            Next
            sb.Append("]")
            Return AddRaw(key, sb.ToString())

        End Function

        Public Function ToJson() As String

            _closed = True
            Return "{" & String.Join(",", _parts.ToArray()) & "}"

        End Function

    End Class

End Class
