''' <summary>
''' Tells a picker whether the company connection it started under is still the program's active
''' one, so a pick made against another company is dropped.
''' </summary>
Friend NotInheritable Class VelratoSqlConnectionStateGuard

    Private Sub New()
    End Sub

    ''' <summary>True while the active connection is set and has the captured connection string.</summary>
    Friend Shared Function IsOpen(connectionString As String) As Boolean
        Return Not String.IsNullOrEmpty(connectionString) AndAlso OBJ.SQLconn IsNot Nothing AndAlso
               String.Equals(OBJ.SQLconn.ConnectionString, connectionString, StringComparison.Ordinal)
    End Function
End Class
