' Turns an exception into a short failure code. A SqlException becomes "SQL_" plus its error
' number, so number 547 gives "SQL_547". Anything else, including Nothing, gives "DATABASE_ERROR".
Imports System.Data.SqlClient
Imports System.Globalization

Friend NotInheritable Class SilaQaidSqlFailureCode

    Private Sub New()
    End Sub

    Friend Shared Function FromException(exception As Exception) As String
        Dim sqlException = TryCast(exception, SqlException)
        If sqlException IsNot Nothing Then Return "SQL_" & sqlException.Number.ToString(CultureInfo.InvariantCulture)
        Return "DATABASE_ERROR"
    End Function

End Class
