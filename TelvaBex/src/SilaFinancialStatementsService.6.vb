' Data-access plumbing and value helpers for the financial statements service. Every read first
' checks SilaCapturedFinancialRead.IsActive and, if set, takes its table or scalar from there;
' otherwise it opens its own SqlConnection for that one call. Accounting reads (the two
' ExecuteAccounting helpers and the fingerprint) run inside SilaClassifiedCostReadScope. The plain
' ExecuteTable and ExecuteScalar helpers do not. CalculateLedgerFingerprint reduces the journal
' rows up to a date to one SHA-256 hex string, and the Safe* converters turn database values into
' defaults instead of throwing.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

Partial Public NotInheritable Class SilaFinancialStatementsService

    ''' <summary>
    ''' 0.0005 is half of 0.001, the step that RoundMoney rounds to.
    ''' </summary>
    Private Const AmountTolerance As Decimal = 0.0005D

    ''' <summary>
    ''' Rows are hashed in QaidID then IDNumber order, so the same data always gives the same
    ''' digest. The query keeps rows flagged Del or DocumentWait and only drops IsQaidLast=1
    ''' headers, so flipping those flags changes the result too. Both the captured and the live
    ''' branch build rows the same way and so return the same 64-character lowercase hex string for
    ''' the same data.
    ''' </summary>
    Private Shared Function CalculateLedgerFingerprint(connectionString As String, toDate As DateTime, Optional scope As SilaFinancialBranchReadScope = Nothing) As String
        Dim fingerprintParameters As List(Of SqlParameter) = Nothing
        ' Gives an empty string when there is no branch scope, which leaves the query unfiltered.
        ' Any branch parameters use the @fsFingerprint prefix so they cannot clash with @ToDate.
        Dim branchFilter As String = BuildBranchFilterText(scope, "q.BranchID", "@fsFingerprint", fingerprintParameters)
        ' The captured branch runs the same SQL text and parameters through
        ' SilaCapturedFinancialRead.Table with the accounting flag True, then hashes the returned
        ' DataTable instead of a live reader.
        If SilaCapturedFinancialRead.IsActive Then
            Dim capturedSql As String =
                "SELECT n.QaidID,n.DocumentDate,n.DocumentType,n.DocumentID," &
                "n.DocumentNo,n.DocumentWait,n.Del,q.IDNumber,q.TreeID," &
                "q.TreeCostID,q.ma,q.da,q.Currma,q.Currda,q.CurrID," &
                "q.CurrSarf,q.DocumentWait,q.Del " &
                "FROM dbo.TblQaidNo n " &
                "INNER JOIN dbo.TblQaid q ON n.QaidID=q.QaidID " &
                "WHERE n.DocumentDate<=@ToDate " &
                "AND ISNULL(n.IsQaidLast,0)<>1" &
                branchFilter &
                " ORDER BY n.QaidID,q.IDNumber"
            Dim capturedParameters As New List(Of SqlParameter)() From {
                New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate.Date}
            }
            If fingerprintParameters IsNot Nothing Then capturedParameters.AddRange(fingerprintParameters)
            Dim capturedTable As DataTable = SilaCapturedFinancialRead.Table(
                connectionString, capturedSql, capturedParameters.ToArray(), True)
            ' Each row becomes its 18 columns joined by 17 pipes, with DBNull written as nothing.
            ' Values 7, DBNull, 3 in the first three columns begin the line "7||3".
            Using provider As SHA256 = SHA256.Create()
                Using reader = capturedTable.CreateDataReader()
                    While reader.Read()
                        Dim rowBuilder As New StringBuilder()
                        For i As Integer = 0 To reader.FieldCount - 1
                            If i > 0 Then rowBuilder.Append("|"c)
                            Dim value As Object = reader.GetValue(i)
                            If Not Convert.IsDBNull(value) Then
                                If TypeOf value Is DateTime Then
                                    ' The round-trip "O" format does not depend on culture, so the
                                    ' same DateTime hashes the same on any machine.
                                    rowBuilder.Append(Convert.ToDateTime(value).ToString("O"))
                                Else
                                    ' Invariant culture keeps decimal separators as "." whatever
                                    ' the thread culture is, so the bytes stay stable.
                                    rowBuilder.Append(Convert.ToString(value, CultureInfo.InvariantCulture))
                                End If
                            End If
                        Next
                        ' The newline ends each row, so two rows cannot run together into the same
                        ' text.
                        rowBuilder.AppendLine()
                        Dim rowBytes As Byte() = Encoding.UTF8.GetBytes(rowBuilder.ToString())
                        ' Hashing row by row means the whole result never has to be held as one
                        ' string. The output buffer is Nothing because only the final digest is
                        ' needed.
                        provider.TransformBlock(rowBytes, 0, rowBytes.Length, Nothing, 0)
                    End While
                    ' Hash can only be read after TransformFinalBlock; the empty array just
                    ' finishes the stream.
                    provider.TransformFinalBlock(New Byte() {}, 0, 0)
                    ' BitConverter gives "AB-CD-…"; removing the dashes and lowercasing leaves
                    ' plain hex.
                    Return BitConverter.ToString(provider.Hash).Replace("-", "").ToLowerInvariant()
                End Using
            End Using
        End If

        Using provider As SHA256 = SHA256.Create()
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Dim sql As String =
                    "SELECT n.QaidID,n.DocumentDate,n.DocumentType,n.DocumentID," &
                    "n.DocumentNo,n.DocumentWait,n.Del,q.IDNumber,q.TreeID," &
                    "q.TreeCostID,q.ma,q.da,q.Currma,q.Currda,q.CurrID," &
                    "q.CurrSarf,q.DocumentWait,q.Del " &
                    "FROM dbo.TblQaidNo n " &
                    "INNER JOIN dbo.TblQaid q ON n.QaidID=q.QaidID " &
                    "WHERE n.DocumentDate<=@ToDate " &
                    "AND ISNULL(n.IsQaidLast,0)<>1" &
                    branchFilter &
                    " ORDER BY n.QaidID,q.IDNumber"
                Using command As New SqlCommand(sql, connection)
                    ' A 240-second timeout, the same as every other helper here, because this
                    ' scans every journal line up to toDate.
                    command.CommandTimeout = 240
                    command.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
                    If fingerprintParameters IsNot Nothing Then
                        For Each parameter As SqlParameter In fingerprintParameters
                            command.Parameters.Add(parameter)
                        Next
                    End If
                    ' The scope is entered on the open connection before the reader starts and is
                    ' disposed only after the reader closes.
                    Using isolation = SilaClassifiedCostReadScope.Enter(connection, Nothing, False)
                        ' SequentialAccess requires columns to be read in ascending order, which
                        ' the inner loop over i does; reading them out of order would fail.
                        Using reader = command.ExecuteReader(CommandBehavior.SequentialAccess)
                            While reader.Read()
                                Dim rowBuilder As New StringBuilder()
                                For i As Integer = 0 To reader.FieldCount - 1
                                    If i > 0 Then rowBuilder.Append("|"c)
                                    Dim value As Object = reader.GetValue(i)
                                    If Not Convert.IsDBNull(value) Then
                                        If TypeOf value Is DateTime Then
                                            rowBuilder.Append(Convert.ToDateTime(value).ToString("O"))
                                        Else
                                            rowBuilder.Append(Convert.ToString(value, CultureInfo.InvariantCulture))
                                        End If
                                    End If
                                Next
                                rowBuilder.AppendLine()
                                Dim rowBytes As Byte() = Encoding.UTF8.GetBytes(rowBuilder.ToString())
                                provider.TransformBlock(rowBytes, 0, rowBytes.Length, Nothing, 0)
                            End While
                        End Using
                    End Using
                End Using
            End Using
            ' Finalized after the connection is disposed, since every row has already been fed to
            ' the hash.
            provider.TransformFinalBlock(New Byte() {}, 0, 0)
            Return BitConverter.ToString(provider.Hash).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Rejects names containing ; ' or " with an exception, and databaseName must not be Nothing.
    ''' The result copies the current connection string, swaps the catalog and marks the intent
    ''' ReadOnly.
    ''' </summary>
    Private Shared Function BuildDatabaseConnectionString(databaseName As String) As String
        If databaseName.Contains(";") OrElse databaseName.Contains("'") OrElse databaseName.Contains("""") Then
            Throw New Exception("اسم قاعدة البيانات غير صالح.")
        End If
        Dim builder As New SqlConnectionStringBuilder(CurrentConnectionString())
        builder.InitialCatalog = databaseName
        builder.ApplicationIntent = ApplicationIntent.ReadOnly
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Opens one connection and checks the three tables in order, throwing on the first one that is
    ''' missing with its name in the message. Because sys.tables is matched by name only, a table in
    ''' any schema counts.
    ''' </summary>
    Private Shared Sub ValidateSourceDatabase(connectionString As String)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            For Each tableName As String In New String() {"TblTree", "TblQaid", "TblQaidNo"}
                Using command As New SqlCommand("SELECT COUNT(1) FROM sys.tables WHERE name=@TableName", connection)
                    command.Parameters.Add("@TableName", SqlDbType.NVarChar, 128).Value = tableName
                    If Convert.ToInt32(command.ExecuteScalar()) = 0 Then Throw New Exception("قاعدة المقارنة لا تحتوي الجدول " & tableName & ".")
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Only the server and catalog are compared, ignoring case. "Server=A;Database=X" and "Data
    ''' Source=a;Initial Catalog=x;User ID=u" count as the same database. If either string fails to
    ''' parse, the whole strings are compared instead.
    ''' </summary>
    Private Shared Function SameDatabase(leftConnection As String, rightConnection As String) As Boolean
        Try
            Dim left As New SqlConnectionStringBuilder(leftConnection)
            Dim right As New SqlConnectionStringBuilder(rightConnection)
            Return String.Equals(left.DataSource, right.DataSource, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(left.InitialCatalog, right.InitialCatalog, StringComparison.OrdinalIgnoreCase)
        Catch
            Return String.Equals(leftConnection, rightConnection, StringComparison.OrdinalIgnoreCase)
        End Try
    End Function

    ''' <summary>
    ''' Resolves the connection string by passing Nothing to the schema service.
    ''' </summary>
    Private Shared Function CurrentConnectionString() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
    End Function

    ''' <summary>
    ''' Goes through the plain ExecuteScalar, so under capture it asks for the scalar with the
    ''' accounting flag False. Unlike ColumnExists, it matches the table in any schema.
    ''' </summary>
    Private Shared Function TableExists(connectionString As String, tableName As String) As Boolean
        Return SafeLong(ExecuteScalar(connectionString, "SELECT COUNT(1) FROM sys.tables WHERE name=@TableName",
                                      New SqlParameter("@TableName", SqlDbType.NVarChar, 128) With {.Value = tableName})) <> 0
    End Function

    ''' <summary>
    ''' The table name is prefixed with dbo., so only the dbo table is checked. OBJECT_ID returns
    ''' NULL for a missing table, which makes the count 0.
    ''' </summary>
    Private Shared Function ColumnExists(connectionString As String, tableName As String, columnName As String) As Boolean
        Return SafeLong(ExecuteScalar(connectionString, "SELECT COUNT(1) FROM sys.columns WHERE object_id=OBJECT_ID(@TableName) AND name=@ColumnName",
                                      New SqlParameter("@TableName", SqlDbType.NVarChar, 260) With {.Value = "dbo." & tableName},
                                      New SqlParameter("@ColumnName", SqlDbType.NVarChar, 128) With {.Value = columnName})) <> 0
    End Function

    ''' <summary>
    ''' Opens the connection itself, because the read scope needs an open connection before the
    ''' command runs.
    ''' </summary>
    Private Shared Function ExecuteAccountingTable(connectionString As String, sql As String,
                                                   ParamArray parameters() As SqlParameter) As DataTable
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Table(connectionString, sql, parameters, True)
        End If
        Dim table As New DataTable()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using isolation = SilaClassifiedCostReadScope.Enter(connection, Nothing, False)
                Using command As New SqlCommand(sql, connection)
                    command.CommandTimeout = 240
                    ' An SqlParameter can belong to only one command's collection, so the same
                    ' instances cannot be passed to a second call.
                    If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row: Nothing when there are no rows, and
    ''' DBNull when that value is NULL.
    ''' </summary>
    Private Shared Function ExecuteAccountingScalar(connectionString As String, sql As String,
                                                    ParamArray parameters() As SqlParameter) As Object
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Scalar(connectionString, sql, parameters, True)
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using isolation = SilaClassifiedCostReadScope.Enter(connection, Nothing, False)
                Using command As New SqlCommand(sql, connection)
                    command.CommandTimeout = 240
                    If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                    Return command.ExecuteScalar()
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' There is no Open call here because SqlDataAdapter.Fill opens and closes the connection
    ''' itself. No read scope is entered.
    ''' </summary>
    Private Shared Function ExecuteTable(connectionString As String, sql As String, ParamArray parameters() As SqlParameter) As DataTable
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Table(connectionString, sql, parameters, False)
        End If
        Dim table As New DataTable()
        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 240
                If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Same as ExecuteAccountingScalar but without the read scope, and the captured-read flag is
    ''' False.
    ''' </summary>
    Private Shared Function ExecuteScalar(connectionString As String, sql As String, ParamArray parameters() As SqlParameter) As Object
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Scalar(connectionString, sql, parameters, False)
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 240
                If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' DemandWritesAllowed is called before any connection opens, so its check happens before the
    ''' database is touched. Writes have no captured path.
    ''' </summary>
    Private Shared Sub ExecuteNonQuery(connectionString As String, sql As String, ParamArray parameters() As SqlParameter)
        SilaCapturedFinancialRead.DemandWritesAllowed()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 240
                If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' ISNULL makes a NULL flag count as 0, so rows whose flags were never set stay included.
    ''' ("q","n") yields " AND ISNULL(q.Del,0)&lt;&gt;1 AND ISNULL(q.DocumentWait,0)&lt;&gt;1 AND
    ''' ISNULL(n.Del,0)&lt;&gt;1 AND ISNULL(n.DocumentWait,0)&lt;&gt;1 ". The aliases are pasted
    ''' into the SQL as given.
    ''' </summary>
    Private Shared Function ActiveJournalFilter(lineAlias As String, headerAlias As String) As String
        Return " AND ISNULL(" & lineAlias & ".Del,0)<>1" &
               " AND ISNULL(" & lineAlias & ".DocumentWait,0)<>1" &
               " AND ISNULL(" & headerAlias & ".Del,0)<>1" &
               " AND ISNULL(" & headerAlias & ".DocumentWait,0)<>1 "
    End Function

    ''' <summary>
    ''' extraParameters is always replaced with a new empty list, even when the scope is absent or
    ''' not branch scoped, so callers never receive Nothing.
    ''' </summary>
    Private Shared Function BuildBranchFilterText(scope As SilaFinancialBranchReadScope, qualifiedColumn As String, parameterPrefix As String, ByRef extraParameters As List(Of SqlParameter)) As String
        extraParameters = New List(Of SqlParameter)()
        If scope Is Nothing OrElse Not scope.IsBranchScoped Then Return ""
        Return scope.BuildFilter(qualifiedColumn, parameterPrefix, extraParameters)
    End Function

    ''' <summary>
    ''' When extra is empty, base itself is returned, not a copy. Otherwise base 2 items plus extra
    ''' 1 item gives a 3-element array: base at indices 0–1 and extra at index 2.
    ''' </summary>
    Private Shared Function CombineParameters(base() As SqlParameter, extra As List(Of SqlParameter)) As SqlParameter()
        If extra Is Nothing OrElse extra.Count = 0 Then Return base
        Dim combined(base.Length + extra.Count - 1) As SqlParameter
        base.CopyTo(combined, 0)
        extra.CopyTo(combined, base.Length)
        Return combined
    End Function

    ''' <summary>
    ''' Drops zero and negative ids, removes duplicates and sorts ascending: {5,0,3,5,-1} becomes
    ''' "3,5". An input with no positive ids gives "".
    ''' </summary>
    Private Shared Function NumericList(values As IEnumerable(Of Long)) As String
        Return String.Join(",", values.Where(Function(value) value > 0).Distinct().OrderBy(Function(value) value).Select(Function(value) value.ToString(CultureInfo.InvariantCulture)).ToArray())
    End Function

    ''' <summary>
    ''' Nothing becomes "", then dots, hyphens and spaces are removed: " 1.02-3 " becomes "1023".
    ''' </summary>
    Private Shared Function NormalizeTreeNumber(value As String) As String
        Return If(value, "").Trim().Replace(".", "").Replace("-", "").Replace(" ", "")
    End Function

    ''' <summary>
    ''' A zero or negative scale is treated as 1. Scale(2500.5, 1000) gives 2.5005, which rounds to
    ''' 2.501.
    ''' </summary>
    Private Shared Function Scale(value As Decimal, displayScale As Decimal) As Decimal
        If displayScale <= 0D Then displayScale = 1D
        Return RoundMoney(value / displayScale)
    End Function

    ''' <summary>
    ''' Rounds to three decimals with midpoints away from zero: 1.0005 becomes 1.001 and -1.0005
    ''' becomes -1.001.
    ''' </summary>
    Private Shared Function RoundMoney(value As Decimal) As Decimal
        Return Math.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Nothing and DBNull give ""; any other value is converted with ToString and trimmed.
    ''' </summary>
    Private Shared Function SafeText(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Parses the value's ToString with the current culture, so "1,5" may parse differently per
    ''' culture. Text that does not parse gives 0.
    ''' </summary>
    Private Shared Function SafeDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Dim result As Decimal
        If Decimal.TryParse(value.ToString(), result) Then Return result
        Return 0D
    End Function

    ''' <summary>
    ''' Integer text is parsed directly. Decimal text then goes through Convert.ToInt64, which
    ''' rounds half to even: "2.5" gives 2 and "3.5" gives 4. A decimal beyond the Int64 range
    ''' throws OverflowException.
    ''' </summary>
    Private Shared Function SafeLong(value As Object) As Long
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Dim result As Long
        If Long.TryParse(value.ToString(), result) Then Return result
        Dim decimalValue As Decimal
        If Decimal.TryParse(value.ToString(), decimalValue) Then Return Convert.ToInt64(decimalValue)
        Return 0
    End Function

    ''' <summary>
    ''' CInt throws OverflowException when the long is outside the Integer range.
    ''' </summary>
    Private Shared Function SafeInteger(value As Object) As Integer
        Return CInt(SafeLong(value))
    End Function

    ''' <summary>
    ''' Numbers are tried first, so "0" is False and "2" is True. Then "True"/"False" text is
    ''' parsed, and anything else is False.
    ''' </summary>
    Private Shared Function SafeBoolean(value As Object) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        Dim numeric As Decimal
        If Decimal.TryParse(value.ToString(), numeric) Then Return numeric <> 0D
        Dim result As Boolean
        Return Boolean.TryParse(value.ToString(), result) AndAlso result
    End Function

    ''' <summary>
    ''' Both Nothing and unparsable text give Date.MinValue, so callers cannot tell a missing date
    ''' from an unparsable one.
    ''' </summary>
    Private Shared Function SafeDate(value As Object) As Date
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        Dim result As Date
        If Date.TryParse(value.ToString(), result) Then Return result
        Return Nothing
    End Function

    ''' <summary>
    ''' Any exception from the conversion yields 0.
    ''' </summary>
    Private Shared Function CurrentUserID() As Long
        Try
            Return Convert.ToInt64(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Plain property bag; the String properties stay Nothing until assigned.
    ''' </summary>
    Private Class AccountInfo
        Public Property TreeID As Long
        Public Property ParentID As Long
        Public Property TreeNum As String
        Public Property TreeName As String
        Public Property TreeType As String
        Public Property IsWorkInProgress As Boolean
    End Class

    Private Class MapInfo
        Public Property TreeID As Long
        Public Property PositionCode As String
        Public Property PerformanceCode As String
        Public Property OciCode As String
        Public Property EquityComponentCode As String
        Public Property NoteCode As String
        Public Property LineCaption As String
        Public Property DisplayOrder As Integer
        Public Property IsConfirmed As Boolean
    End Class

    ''' <summary>
    ''' Unlike MapInfo's strings, ConflictLineCode and ExpectedSide start as "", so they can be
    ''' compared without a null check.
    ''' </summary>
    Private Class ResolvedMap
        Inherits MapInfo
        Public Property SourceTreeID As Long
        Public Property ConflictSourceTreeID As Long
        Public Property ConflictLineCode As String = ""
        Public Property ExpectedSide As String = ""
        Public Property NeedsSideFallback As Boolean
    End Class

    ''' <summary>
    ''' Every amount starts at 0D, so an account that is never filled contributes zero.
    ''' </summary>
    Private Class AccountFigures
        Public Property Closing As Decimal
        Public Property Movement As Decimal
        Public Property Opening As Decimal
        Public Property ComparativeClosing As Decimal
        Public Property ComparativeMovement As Decimal
        Public Property ComparativeOpening As Decimal
        Public Property Prior As Decimal
        Public Property ComparativePrior As Decimal
    End Class

    Partial Private Class UnconfirmedMappingGroup
        Public Property SourceTreeID As Long
    End Class

End Class
