Imports System.Data.SqlClient

Partial Public Class FrmItem
    ' Runs one statement inside the save transaction; values always come in as parameters.
    Private Shared Function CT(sql As String, connection As SqlConnection, transaction As SqlTransaction, ParamArray parameters() As SqlParameter) As Integer
        Using command As New SqlCommand(sql, connection, transaction)
            If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function
End Class
