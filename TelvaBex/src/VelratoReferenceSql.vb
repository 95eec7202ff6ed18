Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Low-level primitives shared across the VelratoReference modules:
''' identifier quoting, string-literal encoding, hashing and the textual
''' form of values used when generating scripts.
''' </summary>
Friend NotInheritable Class VelratoReferenceSql

    Public Const CreateTableKw As String = "CREATE TABLE "

    Public Const AlterTableKw As String = "ALTER TABLE "

    Public Const CreateTriggerKw As String = "CREATE TRIGGER "

    Private Sub New()
    End Sub

#Region "Identifier and literal quoting"

    ' Square-bracket quoting: ']' inside the name is doubled.
    Public Shared Function Q(name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    Public Shared Function Q(schema As String, name As String) As String
        Return Q(schema) & "." & Q(name)
    End Function

    ' Unicode SQL string literal: single quotes are doubled.
    Public Shared Function Lit(text As String) As String
        ' Nothing becomes the bare keyword NULL rather than a quoted empty string. The N
        ' prefix keeps non-ASCII characters in nvarchar context.
        If text Is Nothing Then Return "NULL"
        Return "N'" & text.Replace("'", "''") & "'"
    End Function

    ' Content hash (SHA-256 of the UTF-8 text, lowercase hex, 64 chars).
    Public Shared Function Sha256Hex(text As String) As String
        Using sha As SHA256 = SHA256.Create()
            Dim hash() As Byte = sha.ComputeHash(Encoding.UTF8.GetBytes(text))
            Dim builder As New StringBuilder(hash.Length * 2)

            For Each value As Byte In hash
                builder.Append(value.ToString("x2", CultureInfo.InvariantCulture))
            Next

            Return builder.ToString()
        End Using
    End Function

    ' Lowercase hex rendering of a binary value.
    Public Shared Function ToHex(bytes() As Byte) As String
        Dim builder As New StringBuilder(bytes.Length * 2)

        For Each value As Byte In bytes
            builder.Append(value.ToString("x2", CultureInfo.InvariantCulture))
        Next

        Return builder.ToString()
    End Function

    ' Deterministic, culture-invariant textual form of a value. DBNull maps
    ' to the empty string; binaries become 0x-prefixed hex.
    Public Shared Function Stringify(value As Object) As String
        ' Nothing and DBNull give the same empty string as an empty text value, so the output
        ' cannot tell them apart.
        If value Is Nothing OrElse value Is DBNull.Value Then Return String.Empty

        Dim bytes() As Byte = TryCast(value, Byte())
        If bytes IsNot Nothing Then Return "0x" & ToHex(bytes)

        If TypeOf value Is DateTime Then
            ' Seven fractional digits keep full tick precision (100 ns). The "T" is not a
            ' format specifier and is copied literally.
            Return DirectCast(value, DateTime).ToString(
                "yyyy-MM-ddTHH:mm:ss.fffffff", CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is TimeSpan Then
            Return DirectCast(value, TimeSpan).ToString("c", CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is DateTimeOffset Then
            ' The "o" round-trip form keeps the offset, so equal instants with different
            ' offsets give different text.
            Return DirectCast(value, DateTimeOffset).ToString("o", CultureInfo.InvariantCulture)
        End If

        Dim fmt As IFormattable = TryCast(value, IFormattable)
        ' DateTime, TimeSpan and DateTimeOffset are also IFormattable, so they must be handled
        ' above; here they would get the general format. The invariant culture keeps a decimal
        ' separator of "." whatever the thread culture is, so 1.5 gives "1.5" and never "1,5".
        If fmt IsNot Nothing Then Return fmt.ToString(Nothing, CultureInfo.InvariantCulture)

        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "Messages and patterns"

    ' Heuristically detects a lost connection: the connection is no longer
    ' open, a severe SQL Server error, a known network error number, or an
    ' I/O error - searched along the exception chain.
    Public Shared Function IsConnectionLost(ex As Exception, db As VelratoReferenceDb) As Boolean
        ' When the connection is no longer open, any exception counts as a lost connection,
        ' whatever its type.
        If db IsNot Nothing AndAlso db.Connection IsNot Nothing AndAlso
           db.Connection.State <> ConnectionState.Open Then
            Return True
        End If

        Dim current As Exception = ex
        Do While current IsNot Nothing
            Dim sqlEx As SqlException = TryCast(current, SqlException)
            If sqlEx IsNot Nothing Then
                ' Class is the error severity.
                If sqlEx.Class >= 20 Then Return True        ' severity >= 20: the connection is dead

                Select Case sqlEx.Number
                    Case 53, 64, 121, 233, 596, 1231, 10053, 10054, 10060, 10061,
                         11001, 40197, 40501, 40613
                        Return True
                End Select
            End If

            ' An IOException anywhere in the chain counts, not only at the top.
            If TypeOf current Is IOException Then Return True
            current = current.InnerException
        Loop

        Return False
    End Function

    ' Case-insensitive glob match: the only available wildcard is "*"
    ' (any character sequence, including the empty one); every other
    ' character matches itself.
    Public Shared Function GlobMatch(pattern As String, text As String) As Boolean
        If pattern Is Nothing OrElse text Is Nothing Then Return False

        ' Regex.Escape turns "*" into "\*", which becomes ".*"; every other metacharacter
        ' stays escaped and so matches literally. The anchors force a whole-string match, so
        ' "Tmp*" matches "tmp_Orders" but not "xTmp". An empty pattern matches only the empty
        ' text.
        Dim expression As String = "^" & Regex.Escape(pattern).Replace("\*", ".*") & "$"
        Return Regex.IsMatch(text, expression, RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
    End Function

    ' First line of a text, trimmed and capped to 400 characters.
    Public Shared Function FirstLine(text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty

        ' Only LF is searched; a CR left before it by CRLF text is removed by Trim.
        Dim pos As Integer = text.IndexOf(vbLf, StringComparison.Ordinal)
        Dim line As String = If(pos >= 0, text.Substring(0, pos), text).Trim()

        If line.Length > 400 Then line = line.Substring(0, 400)
        Return line
    End Function

#End Region

End Class

''' <summary>
''' An open, unpooled connection to SQL Server for one task, with a
''' default command timeout, cancellation through a token and an optional
''' observer that receives the text of every command. Each command counts
''' as one round trip.
''' </summary>
Friend NotInheritable Class VelratoReferenceDb
    Implements IDisposable

    Private ReadOnly _token As CancellationToken
    Private ReadOnly _observer As Action(Of String)
    Private ReadOnly _timeout As Integer

    Public ReadOnly Property Connection As SqlConnection
    Public Property RoundTrips As Integer

    Private Sub New(conn As SqlConnection, token As CancellationToken,
                    timeoutSeconds As Integer, observer As Action(Of String))
        Connection = conn
        _token = token
        ' Values below 5, including 0 and negatives, become 5. For example, 2 gives 5 seconds,
        ' so this class never sets an unlimited timeout.
        _timeout = Math.Max(5, timeoutSeconds)
        _observer = observer
    End Sub

    ''' <summary>
    ''' Opens a dedicated, unpooled connection without MARS, registered
    ''' under application name <paramref name="applicationName"/> when one
    ''' is given, with the connect timeout limited to 30 seconds. The
    ''' default command timeout is <paramref name="timeoutSeconds"/>, at
    ''' least 5 seconds. When <paramref name="statistics"/> is set,
    ''' connection statistics are enabled.
    ''' </summary>
    Public Shared Function Open(connectionString As String, applicationName As String,
                                token As CancellationToken, timeoutSeconds As Integer,
                                observer As Action(Of String), statistics As Boolean) As VelratoReferenceDb
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        ' With pooling off, Dispose really closes the physical connection, and the statistics
        ' belong to this connection alone.
        builder.Pooling = False
        ' Without MARS only one reader can be open at a time, so a reader from OpenReader must
        ' be disposed before another command runs on this connection.
        builder.MultipleActiveResultSets = False
        ' A ConnectTimeout of 0 (wait indefinitely) or anything above 30 becomes 30. A value
        ' of 15 stays 15.
        If builder.ConnectTimeout < 1 OrElse builder.ConnectTimeout > 30 Then builder.ConnectTimeout = 30

        If Not String.IsNullOrEmpty(applicationName) Then builder.ApplicationName = applicationName
        ' Checked before the connection object exists, so a cancelled request leaves nothing
        ' to dispose.
        token.ThrowIfCancellationRequested()

        Dim conn As New SqlConnection(builder.ConnectionString)
        Try
            If statistics Then conn.StatisticsEnabled = True
            conn.Open()
        Catch
            ' Disposed on failure because no caller receives the connection to release it.
            conn.Dispose()
            Throw
        End Try

        Return New VelratoReferenceDb(conn, token, timeoutSeconds, observer)
    End Function

    Private Function Prepare(sql As String, timeout As Integer,
                             ps() As SqlParameter) As SqlCommand
        ' A request that is already cancelled is neither counted nor shown to the observer.
        _token.ThrowIfCancellationRequested()
        ' Counted before execution, so a command that later fails or times out still counts as
        ' a round trip.
        RoundTrips += 1

        ' The observer sees the text before execution, even for commands that fail. Parameter
        ' values are not passed to it.
        If _observer IsNot Nothing Then _observer(sql)

        Dim cmd As SqlCommand = Connection.CreateCommand()
        cmd.CommandText = sql
        ' Only a positive per-call timeout overrides the default; 0 or a negative value falls
        ' back to it.
        cmd.CommandTimeout = If(timeout > 0, timeout, _timeout)
        If ps IsNot Nothing Then cmd.Parameters.AddRange(ps)
        Return cmd
    End Function

    ' Cancels a running command; errors are ignored.
    Private Shared Sub SafeCancel(cmd As SqlCommand)
        Try
            cmd.Cancel()
        Catch
            ' best effort
        End Try
    End Sub

#Region "Synchronous roundtrips"

    ' Single statement/batch without a resultset; returns the number of
    ' affected rows.
    Public Function NonQuery(sql As String) As Integer
        Return NonQuery(sql, 0, Nothing)
    End Function

    Public Function NonQuery(sql As String, timeout As Integer, ps() As SqlParameter) As Integer
        Using cmd As SqlCommand = Prepare(sql, timeout, ps)
            ' The registration is disposed before the command, so the cancel callback cannot
            ' run on a disposed command.
            Using reg As CancellationTokenRegistration = _token.Register(Sub() SafeCancel(cmd))
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ' First column of the first row; DBNull.Value becomes Nothing.
    Public Function Scalar(sql As String) As Object
        Return Scalar(sql, 0, Nothing)
    End Function

    Public Function Scalar(sql As String, timeout As Integer, ps() As SqlParameter) As Object
        Using cmd As SqlCommand = Prepare(sql, timeout, ps)
            Using reg As CancellationTokenRegistration = _token.Register(Sub() SafeCancel(cmd))
                Dim result As Object = cmd.ExecuteScalar()

                ' A NULL value and an empty result both come back as Nothing.
                Return If(result Is DBNull.Value, Nothing, result)
            End Using
        End Using
    End Function

    ' Complete result, filled into a DataSet with the invariant culture.
    Public Function FillSet(sql As String, timeout As Integer,
                            ps() As SqlParameter) As DataSet
        Using cmd As SqlCommand = Prepare(sql, timeout, ps)
            Using reg As CancellationTokenRegistration = _token.Register(Sub() SafeCancel(cmd))
                Using adp As New SqlDataAdapter(cmd)
                    Dim ds As New DataSet()

                    ' The invariant locale makes sorting, filtering and expressions on the
                    ' tables independent of the thread culture.
                    ds.Locale = CultureInfo.InvariantCulture
                    adp.Fill(ds)
                    Return ds
                End Using
            End Using
        End Using
    End Function

    Public Function FillTable(sql As String) As DataTable
        Return FillSet(sql, 0, Nothing).Tables(0)
    End Function

    ' Streaming reader with the given command behavior; the returned
    ' wrapper owns the command and its cancellation registration.
    Public Function OpenReader(sql As String, timeout As Integer,
                               behavior As CommandBehavior) As VelratoReferenceReader
        Dim cmd As SqlCommand = Prepare(sql, timeout, Nothing)
        ' The registration comes before ExecuteReader so cancellation can interrupt it. On
        ' success, ownership of both passes to the wrapper.
        Dim reg As CancellationTokenRegistration = _token.Register(Sub() SafeCancel(cmd))
        Try
            Dim reader As SqlDataReader = cmd.ExecuteReader(behavior)
            Return New VelratoReferenceReader(cmd, reader, reg)
        Catch
            reg.Dispose()
            cmd.Dispose()
            Throw
        End Try
    End Function

#End Region

    ' Bytes received on this connection; 0 if the statistics are disabled
    ' or the value cannot be read.
    Public Function BytesReceived() As Long
        Try
            If Not Connection.StatisticsEnabled Then Return 0L

            Return Convert.ToInt64(Connection.RetrieveStatistics()("BytesReceived"),
                                   CultureInfo.InvariantCulture)
        Catch
            Return 0L
        End Try
    End Function

    ' Cancellation token of the task.
    Public ReadOnly Property Token As CancellationToken
        Get
            Return _token
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Only the connection is released here; readers from OpenReader must be disposed
            ' by whoever holds them.
            Connection.Dispose()
        Catch
            ' best effort
        End Try
    End Sub
End Class

''' <summary>
''' A live reader from <see cref="VelratoReferenceDb.OpenReader"/>. It owns
''' its command together with the cancellation registration and disposes
''' all three.
''' </summary>
Friend NotInheritable Class VelratoReferenceReader
    Implements IDisposable

    Private ReadOnly _cmd As SqlCommand
    Private _reg As CancellationTokenRegistration

    Public ReadOnly Property Reader As SqlDataReader

    Public Sub New(cmd As SqlCommand, r As SqlDataReader, reg As CancellationTokenRegistration)
        _cmd = cmd
        Reader = r
        _reg = reg
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Each step is guarded separately so that a failure while closing the reader still
            ' releases the registration and the command.
            Reader.Dispose()
        Catch
        End Try
        Try
            _reg.Dispose()
        Catch
        End Try
        Try
            _cmd.Dispose()
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' Controlled end of a run, carrying the status it ended with.
''' </summary>
Friend NotInheritable Class VelratoReferenceStopException
    Inherits Exception

    Public ReadOnly Property Status As VelratoReferenceStatus

    Public Sub New(status As VelratoReferenceStatus, message As String)
        MyBase.New(message)
        Me.Status = status
    End Sub
End Class

''' <summary>
''' A row of a policy list. Object and column names are glob patterns;
''' the schema is compared case-insensitively.
''' </summary>
Public NotInheritable Class VelratoReferencePolicyEntry
    Public Property Schema As String = "dbo"
    Public Property Name As String = String.Empty

    Public Property Column As String = String.Empty

    Public Property Policy As String = String.Empty
    Public Property Reason As String = String.Empty

    Public Function Matches(schemaName As String, tableName As String) As Boolean
        ' The schema is compared exactly, ignoring case. A "*" in Schema is not a wildcard.
        Return String.Equals(Schema, schemaName, StringComparison.OrdinalIgnoreCase) AndAlso
               VelratoReferenceSql.GlobMatch(Name, tableName)
    End Function

    ''' <summary>
    ''' With the default empty Column, this overload matches only an empty column name.
    ''' </summary>
    Public Function Matches(schemaName As String, tableName As String, columnName As String) As Boolean
        Return Matches(schemaName, tableName) AndAlso
               VelratoReferenceSql.GlobMatch(Column, columnName)
    End Function
End Class
