Imports System.Data.SqlClient

''' <summary>
''' Startup loading: DoWork runs on a background task while the main form finishes opening and
''' opens one connection with SqlConnectionString, so the pool holds a ready connection for
''' the first screens. A failure is only traced; the screens open their own connections anyway.
''' </summary>
Public Class FrmLoad
    Public Property SqlConnectionString As String = ""

    Public Sub DoWork()
        If String.IsNullOrWhiteSpace(SqlConnectionString) Then Return
        Try
            Using conn As New SqlConnection(SqlConnectionString)
                conn.Open()
            End Using
        Catch ex As Exception
            Trace.TraceWarning("FrmLoad.DoWork: " & ex.Message)
        End Try
    End Sub
End Class
