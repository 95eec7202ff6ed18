Imports System.Data.SqlClient

' A data access object of its own for work off the UI thread: it opens its own connection to the
' company it is given, so the form's shared connection is never used from a pool thread.
Public NotInheritable Class clsOBJ
    Implements IDisposable

    Private _connection As SqlConnection

    ' A command on this object's connection (opened to connectionString on first use).
    Public Function CreateParameterizedCommand(sql As String, connectionString As String) As SqlCommand
        If _connection Is Nothing Then
            _connection = New SqlConnection(connectionString)
            _connection.Open()
        End If
        Return New SqlCommand(sql, _connection)
    End Function

    ' Runs the command and returns the number of rows it changed.
    Public Function ExecuteNonQueryResult(command As SqlCommand) As Integer
        Return command.ExecuteNonQuery()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _connection IsNot Nothing Then _connection.Dispose()
        _connection = Nothing
    End Sub

End Class
