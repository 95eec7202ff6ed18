Imports System.Data.SqlClient

' Small parameterized reads on a given connection string.
Friend NotInheritable Class BranchIO

    Private Sub New()
    End Sub

    ' Returns the first column of the first row as text, or defaultValue when there is no row, the
    ' value is NULL or the read fails.
    Friend Shared Function ReadScalarOrDefault(connectionString As String, sql As String,
                                               configure As Action(Of SqlCommand), defaultValue As String) As String
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand(sql, connection)
                    If configure IsNot Nothing Then configure(command)
                    Dim value = command.ExecuteScalar()
                    If value Is Nothing OrElse value Is DBNull.Value Then Return defaultValue
                    Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                End Using
            End Using
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

End Class
