Imports System.Data.SqlClient

''' <summary>Reads a report query into a table through a data reader, with the caller's parameters.</summary>
Public NotInheritable Class SilaQueryApiClient

    Private Sub New()
    End Sub

    Public Shared Function LoadTablePreferReader(sql As String, connectionString As String, parameters As IEnumerable(Of SqlParameter)) As DataTable
        Dim table As New DataTable()
        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 120
                If parameters IsNot Nothing Then
                    ' Copies, so the caller's list can be run again on another command.
                    For Each p In parameters
                        command.Parameters.Add(CType(CType(p, ICloneable).Clone(), SqlParameter))
                    Next
                End If
                connection.Open()
                Using reader = command.ExecuteReader()
                    table.Load(reader)
                End Using
            End Using
        End Using
        Return table
    End Function

End Class
