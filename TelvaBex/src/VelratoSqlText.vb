' Builds Unicode T-SQL LIKE literals for substring search, escaping quotes and the wildcards % _ [
' so user text matches literally.
Imports System.Text

Friend Module VelratoSqlText
    ''' <summary>
    ''' For example, 50%_off gives N'%50[%][_]off%', and Nothing gives N'%%', which matches any
    ''' non-null value.
    ''' </summary>
    Public Function LikeContains(text As String) As String
        Return "N'%" & EscapeLikeText(text) & "%'"
    End Function

    Public Function EscapeLikeText(text As String) As String
        Dim value As String = If(text, String.Empty)
        Dim builder As New StringBuilder(value.Length + 8)
        For Each ch As Char In value
            Select Case ch
                Case "'"c
                    builder.Append("''")
                Case "["c
                    builder.Append("[[]")
                Case "%"c
                    builder.Append("[%]")
                Case "_"c
                    builder.Append("[_]")
                Case Else
                    builder.Append(ch)
            End Select
        Next
        Return builder.ToString()
    End Function
End Module
