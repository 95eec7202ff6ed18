Imports System.Text.RegularExpressions

''' <summary>
''' Creates and verifies the shared company-registry database. It is a plain
''' database holding the central COMPANY table.
''' </summary>
Public NotInheritable Class SilaCompanyRegistryProvisioning

    Private Sub New()
    End Sub

    Public Shared Function IsValidRegistryDatabaseName(name As String) As Boolean
        ' \A and \z anchor the whole string, and only ASCII letters, digits and underscore pass.
        ' This lets the name sit inside N'...' and [...] unescaped. "Reg_1" passes; "My Reg"
        ' fails.
        Return Not String.IsNullOrWhiteSpace(name) AndAlso
               Regex.IsMatch(name, "\A[A-Za-z0-9_]+\z", RegexOptions.CultureInvariant)
    End Function

    Public Shared Function BuildEnsureDatabaseSql(registryDatabaseName As String) As String
        ValidateName(registryDatabaseName)
        ' The existence check makes this repeatable and leaves an existing database untouched.
        ' Arabic_CI_AS applies only to a newly created one.
        Return "IF DB_ID(N'" & registryDatabaseName & "') IS NULL CREATE DATABASE [" & registryDatabaseName & "] COLLATE Arabic_CI_AS"
    End Function

    Public Shared Function BuildEnsureCompanyTableSql() As String
        ' This is repeatable: an existing COMPANY table keeps its rows and is not altered.
        Return "IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NULL CREATE TABLE [dbo].[COMPANY]([COMPANY] [nvarchar](max) NULL,[databasename] [nvarchar](max) NULL)"
    End Function

    Public Shared Sub EnsureRegistry(masterConnectionString As String, registryDatabaseName As String)
        ValidateName(registryDatabaseName)
        Try
            Using connection As New SqlClient.SqlConnection(masterConnectionString)
                connection.Open()
                Using create As New SqlClient.SqlCommand(BuildEnsureDatabaseSql(registryDatabaseName), connection)
                    create.ExecuteNonQuery()
                End Using
            End Using

            ' This reconnects with InitialCatalog set to the registry, which can only be opened
            ' once the step above has created it.
            Dim builder As New SqlClient.SqlConnectionStringBuilder(masterConnectionString) With {
                .InitialCatalog = registryDatabaseName
            }
            Using registry As New SqlClient.SqlConnection(builder.ConnectionString)
                registry.Open()
                Using createTable As New SqlClient.SqlCommand(BuildEnsureCompanyTableSql(), registry)
                    createTable.ExecuteNonQuery()
                End Using
            End Using
        Catch failure As Exception
            Trace.TraceError("SILA_REGISTRY_PROVISIONING_FAILED ErrorType=" &
                failure.[GetType]().FullName)
            ' The Arabic cause becomes the message and the original stays as InnerException. The
            ' trace records only the type name.
            Throw New InvalidOperationException(DescribeFailure(failure), failure)
        End Try
    End Sub

    ''' <summary>
    ''' Proves that SQL answered and did not return the registry database before using it
    ''' as an empty-registry baseline.  A permission denial, connection failure,
    ''' unreadable catalog, or claimed absence does not prove an existing but invisible or
    ''' damaged registry.  The sysadmin/VIEW ANY DATABASE branch guards against the general
    ''' permission denial that also makes anonymous sys.databases reads return no rows.
    ''' </summary>
    Public Shared Function IsRegistryDatabaseConfirmedAbsent(masterConnectionString As String,
                                                             registryDatabaseName As String) As Boolean
        ' An invalid name means "not proven absent", so it returns False instead of throwing.
        If Not IsValidRegistryDatabaseName(registryDatabaseName) Then Return False
        Try
            Using connection As New SqlClient.SqlConnection(masterConnectionString)
                connection.Open()
                Using command As New SqlClient.SqlCommand(BuildRegistryAbsentConfirmationSql(), connection)
                    command.Parameters.Add("@name", System.Data.SqlDbType.NVarChar, 128).Value = registryDatabaseName
                    Using reader = command.ExecuteReader()
                        ' No row, like any exception below, counts as not confirmed absent.
                        If Not reader.Read() Then Return False
                        Dim canEnumerate = reader.GetBoolean(0)
                        Dim exists = reader.GetBoolean(1)
                        Return canEnumerate AndAlso Not exists
                    End Using
                End Using
            End Using
        Catch failure As Exception
            Trace.TraceError("SILA_REGISTRY_ABSENT_CONFIRMATION_FAILED ErrorType=" &
                failure.[GetType]().FullName)
            Return False
        End Try
    End Function

    Public Shared Function BuildRegistryAbsentConfirmationSql() As String
        Return "DECLARE @canEnumerate bit = 0; " &
            "IF IS_SRVROLEMEMBER(N'sysadmin') = 1 OR " &
            "EXISTS(SELECT 1 FROM sys.fn_my_permissions(NULL, N'SERVER') " &
            "WHERE permission_name = N'VIEW ANY DATABASE') SET @canEnumerate = 1; " &
            "SELECT @canEnumerate, CAST(CASE WHEN EXISTS(" &
            "SELECT 1 FROM sys.databases WHERE name = @name) THEN 1 ELSE 0 END AS bit)"
    End Function

    ' Read-only: reports whether the exact registry database exists.
    ' Any read failure is treated as unknown and returns False.
    Public Shared Function IsRegistryDatabaseConfirmedPresent(masterConnectionString As String,
                                                              registryDatabaseName As String) As Boolean
        If Not IsValidRegistryDatabaseName(registryDatabaseName) Then Return False
        Try
            Using connection As New SqlClient.SqlConnection(masterConnectionString)
                connection.Open()
                Using command As New SqlClient.SqlCommand(
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.databases WHERE name = @name) " &
                    "THEN 1 ELSE 0 END", connection)
                    command.Parameters.Add("@name", System.Data.SqlDbType.NVarChar, 128).Value = registryDatabaseName
                    ' A database hidden from this login reads as 0, so False means "not seen".
                    Return Convert.ToInt32(command.ExecuteScalar()) = 1
                End Using
            End Using
        Catch failure As Exception
            Trace.TraceError("SILA_REGISTRY_PRESENT_CONFIRMATION_FAILED ErrorType=" &
                failure.[GetType]().FullName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a registry-provisioning failure to an Arabic, actionable explanation so the
    ''' launch dialog names the real cause instead of only the exception type.
    ''' </summary>
    Public Shared Function DescribeFailure(failure As Exception) As String
        Dim sql = FindSqlException(failure)
        ' A failure with no SqlException anywhere in its InnerException chain maps to 0 and the
        ' general message.
        Return DescribeFailureForSqlNumber(If(sql Is Nothing, 0, sql.Number))
    End Function

    ''' <summary>
    ''' Classifies a numeric SQL Server error into an actionable Arabic cause:
    ''' connectivity, missing CREATE DATABASE permission, or a registry database
    ''' that cannot be opened.
    ''' </summary>
    Public Shared Function DescribeFailureForSqlNumber(sqlNumber As Integer) As String
        Select Case sqlNumber
            ' This matches the coordinator's transient list except 4060, which is reported here as
            ' an unopenable registry.
            Case -2, 53, 64, 233, 258, 10053, 10054, 10060, 11001
                Return "تعذر الاتصال بخادم SQL أثناء إنشاء سجل الأنشطة. تحقق من تشغيل خدمة SQL Server ثم أعد المحاولة."
            Case 262, 300
                Return "لا تملك صلاحية إنشاء قاعدة البيانات على الخادم. استخدم حسابًا لديه صلاحية CREATE DATABASE، أو اطلب من مسؤول الخادم إنشاء قاعدة سجل النظام."
            Case 4060
                Return "تعذر فتح قاعدة سجل الأنشطة على الخادم. تحقق من الصلاحيات على القاعدة ثم أعد المحاولة."
            Case Else
                Return "تعذر إنشاء قاعدة سجل الأنشطة على الخادم. تحقق من اتصال الخادم وصلاحيات الإنشاء ثم أعد المحاولة."
        End Select
    End Function

    Private Shared Function FindSqlException(failure As Exception) As SqlClient.SqlException
        Dim current = failure
        ' Walks InnerException only. The outermost SqlException wins.
        While current IsNot Nothing
            Dim sql = TryCast(current, SqlClient.SqlException)
            If sql IsNot Nothing Then Return sql
            current = current.InnerException
        End While
        Return Nothing
    End Function

    Private Shared Sub ValidateName(registryDatabaseName As String)
        If Not IsValidRegistryDatabaseName(registryDatabaseName) Then
            Throw New InvalidOperationException(
                "اسم قاعدة سجل الأنشطة غير صالح؛ يجب أن يكون اسمًا بسيطًا بلا مسافات أو رموز.")
        End If
    End Sub
End Class
