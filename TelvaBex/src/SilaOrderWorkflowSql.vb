''' <summary>
''' Shared ADO.NET helpers for the order workflow: connection and transaction guards, command
''' runners, null-tolerant number conversions and a per-document lock. Query, Scalar and Execute
''' each build their command through NewCommand and AddPairs. Each command therefore runs on the
''' caller's connection and transaction and binds alternating name and value arguments as
''' parameters.
''' </summary>
Friend NotInheritable Class SilaOrderWorkflowSql
    Private Sub New()
    End Sub

    Friend Shared Sub RequireOpen(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction)
        If connection Is Nothing OrElse connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("يلزم اتصال مفتوح بقاعدة الشركة.")
        ' A Nothing transaction passes this check, but one opened on another connection is
        ' rejected.
        If transaction IsNot Nothing AndAlso Not ReferenceEquals(transaction.Connection, connection) Then Throw New InvalidOperationException("المعاملة لا تخص هذا الاتصال.")
    End Sub

    Friend Shared Sub RequireTransaction(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction)
        RequireOpen(connection, transaction)
        ' RequireOpen runs first, so a closed connection is reported before a missing transaction.
        If transaction Is Nothing Then Throw New InvalidOperationException("يلزم اتصال ومعاملة المستند المفتوحة نفسها.")
    End Sub

    Friend Shared Function NewCommand(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sql As String) As SqlClient.SqlCommand
        Return New SqlClient.SqlCommand(sql, connection, transaction) With {.CommandTimeout = 120}
    End Function

    Friend Shared Function Query(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sql As String, ParamArray pairs() As Object) As DataTable
        Using cmd = NewCommand(connection, transaction, sql)
            AddPairs(cmd, pairs)
            ' The invariant locale keeps the table's text comparisons independent of the machine's
            ' culture.
            Dim table As New DataTable With {.Locale = System.Globalization.CultureInfo.InvariantCulture}
            Using adapter As New SqlClient.SqlDataAdapter(cmd)
                adapter.Fill(table)
            End Using
            Return table
        End Using
    End Function

    Friend Shared Function Scalar(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sql As String, ParamArray pairs() As Object) As Object
        Using cmd = NewCommand(connection, transaction, sql)
            AddPairs(cmd, pairs)
            ' ExecuteScalar returns Nothing when no rows come back, so callers see DBNull both for
            ' no rows and for a NULL first cell.
            Return If(cmd.ExecuteScalar(), DBNull.Value)
        End Using
    End Function

    Friend Shared Function Execute(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sql As String, ParamArray pairs() As Object) As Integer
        Using cmd = NewCommand(connection, transaction, sql)
            AddPairs(cmd, pairs)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Friend Shared Function ToLong(value As Object) As Long
        ' Nothing and DBNull both become 0, so a missing value cannot be told from a real zero;
        ' ToDec and ToInt do the same.
        If value Is Nothing OrElse IsDBNull(value) Then Return 0L
        Return Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function ToDec(value As Object) As Decimal
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Return Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function ToInt(value As Object) As Integer
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Return Convert.ToInt32(value, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Sub LockDocument(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, docType As Long, fatoraId As Long)
        ' A negative sp_getapplock result means the lock was not granted within 15 seconds and is
        ' raised as error 51131. A transaction-owned lock is held until the caller's transaction
        ' ends. For example, docType 3 and fatoraId 42 lock Sila:OrderWorkflow:3:42.
        Execute(connection, transaction,
                "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; " &
                "IF @r<0 THROW 51131,'ORDER_WORKFLOW_BUSY',1;",
                "@res", "Sila:OrderWorkflow:" & docType.ToString(System.Globalization.CultureInfo.InvariantCulture) & ":" & fatoraId.ToString(System.Globalization.CultureInfo.InvariantCulture))
    End Sub

    Private Shared Sub AddPairs(command As SqlClient.SqlCommand, pairs() As Object)
        If pairs Is Nothing Then Return
        ' Reads name, value pairs and skips a trailing unpaired element, so ("@a", 5, "@b") adds
        ' only @a. A Nothing value is sent as DBNull.
        For i = 0 To pairs.Length - 2 Step 2
            command.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
        Next
    End Sub
End Class
