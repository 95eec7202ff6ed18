' Helpers shared by this partial class for reading the database schema and running SQL inside the
' caller's connection and transaction. The existence probes build catalog queries by passing names
' through SqlLiteral, run them through ExecuteScalar, and map the single value through ToInteger.
' A missing row or a NULL therefore becomes 0 and reads as false. All three command wrappers use a
' 120-second timeout. The guards at the end require an open connection and a transaction bound to
' that same connection object.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaItemMasterMigrationService
    ''' <summary>
    ''' OBJECT_ID resolves the name in dbo, and sys.tables only holds tables, so a view with the
    ''' same name gives a count of 0.
    ''' </summary>
    Private Shared Function TableExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As Boolean
        Return ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.tables WHERE object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "')")) = 1
    End Function

    ''' <summary>
    ''' The tempdb.. prefix lets OBJECT_ID resolve a session temp name such as #Work, and CASE turns
    ''' the NULL for a missing table into 0.
    ''' </summary>
    Private Shared Function TempTableExists(connection As SqlConnection, transaction As SqlTransaction, tempTableName As String) As Boolean
        Return ToInteger(ExecuteScalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'tempdb.." & SqlLiteral(tempTableName) & "') IS NULL THEN 0 ELSE 1 END")) = 1
    End Function

    Private Shared Function ViewExists(connection As SqlConnection, transaction As SqlTransaction, viewName As String) As Boolean
        Return ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.views WHERE object_id=OBJECT_ID(N'dbo." & SqlLiteral(viewName) & "')")) = 1
    End Function

    Private Shared Function ColumnExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String) As Boolean
        Return ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "') AND name=N'" & SqlLiteral(columnName) & "'")) = 1
    End Function

    ''' <summary>
    ''' A missing column returns no row, so ExecuteScalar yields Nothing and ToInteger gives 0; a
    ''' missing column is therefore reported as not nullable.
    ''' </summary>
    Private Shared Function IsColumnNullable(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String) As Boolean
        Return ToInteger(ExecuteScalar(connection, transaction, "SELECT is_nullable FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "') AND name=N'" & SqlLiteral(columnName) & "'")) = 1
    End Function

    ''' <summary>
    ''' The adapter uses the command's connection and transaction, so the rows read include
    ''' uncommitted changes made earlier in the same transaction.
    ''' </summary>
    Private Shared Function ExecuteDataTable(connection As SqlConnection, transaction As SqlTransaction, sql As String) As DataTable
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            Using adapter As New SqlDataAdapter(command)
                Dim result As New DataTable()
                adapter.Fill(result)
                Return result
            End Using
        End Using
    End Function

    Private Shared Function ExecuteScalar(connection As SqlConnection, transaction As SqlTransaction, sql As String) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            Return command.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub ExecuteNonQuery(connection As SqlConnection, transaction As SqlTransaction, sql As String)
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Nothing and DBNull both become an empty string, and the invariant culture keeps the text of
    ''' numbers and dates the same on every machine locale.
    ''' </summary>
    Private Shared Function SafeString(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Nothing and DBNull become 0. A bit column such as is_nullable converts true to 1, which is
    ''' what the probes compare against.
    ''' </summary>
    Private Shared Function ToInteger(value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Any closing bracket inside the name is doubled, so a]b becomes [a]]b], and Nothing becomes
    ''' [].
    ''' </summary>
    Private Shared Function QuoteIdentifier(value As String) As String
        Return "[" & (If(value, "")).Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Only doubles single quotes, so O'Neil becomes O''Neil; callers supply the surrounding N'...'
    ''' themselves.
    ''' </summary>
    Private Shared Function SqlLiteral(value As String) As String
        Return (If(value, "")).Replace("'", "''")
    End Function

#Region "Database context guards"

    Private Shared Sub ValidateOpenConnection(connection As SqlConnection)
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If connection.State <> ConnectionState.Open Then
            Throw New InvalidOperationException("The supplied SQL connection must be open.")
        End If
    End Sub

    Private Shared Sub ValidateDatabaseContext(connection As SqlConnection, transaction As SqlTransaction)
        ValidateOpenConnection(connection)
        If transaction Is Nothing Then Throw New ArgumentNullException(NameOf(transaction))
        ' The check compares object references, so a different connection object with the same
        ' connection string is still rejected.
        If transaction.Connection Is Nothing OrElse Not Object.ReferenceEquals(transaction.Connection, connection) Then
            Throw New InvalidOperationException("The supplied SQL transaction must belong to the supplied connection.")
        End If
    End Sub

#End Region
End Class
