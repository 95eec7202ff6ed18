Imports System.Data.SqlClient

''' <summary>
''' Lets a cost or balance computation read classified documents too, so running costs and
''' balances come out whole: while the scope is open the connection's privacy session key
''' (SESSION_CONTEXT 'sila_privacy_session') is cleared, and on Dispose it is put back. A restricted
''' read, or a connection without that key, is left as it is.
''' </summary>
Public NotInheritable Class SilaClassifiedCostReadScope
    Implements IDisposable

    Private ReadOnly _connection As SqlConnection
    Private ReadOnly _transaction As SqlTransaction
    Private ReadOnly _previous As Object
    Private _disposed As Boolean

    Private Sub New(connection As SqlConnection, transaction As SqlTransaction, previous As Object)
        _connection = connection
        _transaction = transaction
        _previous = previous
    End Sub

    Public Shared Function Enter(connection As SqlConnection, transaction As SqlTransaction, restricted As Boolean) As SilaClassifiedCostReadScope
        If restricted OrElse connection Is Nothing OrElse connection.State <> ConnectionState.Open Then Return New SilaClassifiedCostReadScope(Nothing, Nothing, Nothing)
        Dim previous As Object
        Using command As New SqlCommand("SELECT SESSION_CONTEXT(N'sila_privacy_session')", connection, transaction)
            previous = command.ExecuteScalar()
        End Using
        If previous Is Nothing OrElse IsDBNull(previous) Then Return New SilaClassifiedCostReadScope(Nothing, Nothing, Nothing)
        SetKey(connection, transaction, DBNull.Value)
        Return New SilaClassifiedCostReadScope(connection, transaction, previous)
    End Function

    Private Shared Sub SetKey(connection As SqlConnection, transaction As SqlTransaction, value As Object)
        Using command As New SqlCommand("EXEC sys.sp_set_session_context @key=N'sila_privacy_session',@value=@value", connection, transaction)
            command.Parameters.Add("@value", SqlDbType.Variant).Value = value
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True
        If _connection Is Nothing OrElse _connection.State <> ConnectionState.Open Then Return
        ' A finished transaction can no longer carry the command; the key is put back on the connection.
        Dim transaction = If(_transaction IsNot Nothing AndAlso _transaction.Connection Is _connection, _transaction, Nothing)
        SetKey(_connection, transaction, _previous)
    End Sub

End Class
