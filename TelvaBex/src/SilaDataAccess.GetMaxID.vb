' The short GetMaxID that callers use: the data access's own connection, under the thread's cultures.
Partial Public Class SilaDataAccess

    Public Function GetMaxID(TableName As String, IDColumnString As String, Optional ColumnString As String = "") As Double
        Return GetMaxID(Threading.Thread.CurrentThread.CurrentCulture, Threading.Thread.CurrentThread.CurrentUICulture, SQLconn.ConnectionString, TableName, IDColumnString, ColumnString)
    End Function

End Class
