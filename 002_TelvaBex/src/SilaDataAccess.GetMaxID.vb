' The short GetMaxID that callers use: the data access's own connection and cultures.
Partial Public Class SilaDataAccess

    Public Function GetMaxID(TableName As String, IDColumnString As String, Optional ColumnString As String = "") As Double
        Return GetMaxID(CulterInfo, CulterUIInfo, SQLconn.ConnectionString, TableName, IDColumnString, ColumnString)
    End Function

End Class
