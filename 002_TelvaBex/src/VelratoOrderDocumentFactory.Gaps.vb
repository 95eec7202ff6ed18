Imports System.Data.SqlClient

Partial Public NotInheritable Class VelratoOrderDocumentFactory

    ' The workflow books of one type on a company's connection, for callers that hold only its
    ' connection string.
    Public Shared Function OrderTargetBooks(ByVal connectionString As String, ByVal bookType As Integer, ByVal userNo As Long,
                                            Optional ByVal sheetCondition As String = "") As List(Of VelratoOrderTargetBook)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return TargetBooks(connection, Nothing, bookType, userNo, Nothing, sheetCondition)
        End Using
    End Function

End Class
