' Builds and runs CREATE DATABASE for a new company database on a connection the caller opens and
' owns. The first try uses a caller-chosen folder. If a listed SQL error number appears, it tries
' again with the instance's default data and log paths. After a successful create, it tries to
' turn on snapshot read options and ignores any failure. The remaining helpers read SqlException
' numbers: they collect every number, detect 1801, and pick an Arabic user message ahead of the
' caller's fallback text. Names are embedded by doubling ] inside brackets and ' inside literals.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Friend NotInheritable Class SilaNewCompanyDatabaseCreation

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The name is trimmed, and a Nothing or blank name throws. If either folder is blank, a plain
    ''' CREATE DATABASE lets the server place the files. Otherwise, for "Co1" with data folder
    ''' "D:\Data", the data file is D:\Data\Co1.mdf and the log is Co1.ldf in the log folder, with
    ''' logical names Co1 and Co1_Log.
    ''' </summary>
    Friend Shared Function BuildCreateDatabaseSql(databaseName As String, dataFolder As String, logFolder As String) As String
        Dim clean = (If(databaseName, String.Empty)).Trim()
        If clean.Length = 0 Then Throw New ArgumentException("اسم قاعدة البيانات فارغ.")
        If String.IsNullOrWhiteSpace(dataFolder) OrElse String.IsNullOrWhiteSpace(logFolder) Then
            Return "CREATE DATABASE [" & BracketName(clean) & "]"
        End If
        Return " CREATE DATABASE [" & BracketName(clean) & "] ON  PRIMARY ( NAME = N'" & LiteralValue(clean) &
               "', FILENAME = N'" & LiteralValue(Path.Combine(dataFolder.Trim(), clean & ".mdf")) &
               "' , SIZE = 167872KB , MAXSIZE = UNLIMITED, FILEGROWTH = 16384KB )  LOG ON ( NAME = N'" & LiteralValue(clean) &
               "_Log', FILENAME = N'" & LiteralValue(Path.Combine(logFolder.Trim(), clean & ".ldf")) & "' , SIZE = 2048KB , MAXSIZE = 2048GB , FILEGROWTH = 16384KB ) "
    End Function

    ''' <summary>
    ''' These numbers both trigger the default-path retry and select the path message in
    ''' BuildFailureMessage.
    ''' </summary>
    Friend Shared Function ShouldRetryWithServerDefaultPaths(sqlNumber As Integer) As Boolean
        Select Case sqlNumber
            Case 5, 5120, 5123, 5133 : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Checks the top-level Number and then every SqlError, because a listed number may not be the
    ''' first error.
    ''' </summary>
    Friend Shared Function ShouldRetryWithServerDefaultPaths(failure As SqlException) As Boolean
        If failure Is Nothing Then Return False
        If ShouldRetryWithServerDefaultPaths(failure.Number) Then Return True
        For Each sqlError As SqlError In failure.Errors
            If ShouldRetryWithServerDefaultPaths(sqlError.Number) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Outputs are reset first, so any failure leaves both empty. It returns True only when both
    ''' paths are non-empty; a NULL property converts to an empty string and so gives False.
    ''' </summary>
    Friend Shared Function TryReadServerDefaultPaths(connection As SqlConnection,
                                                     ByRef dataPath As String,
                                                     ByRef logPath As String) As Boolean
        dataPath = String.Empty
        logPath = String.Empty
        Try
            Using command As New SqlCommand(
                "SELECT CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultDataPath')), " &
                "CONVERT(nvarchar(4000),SERVERPROPERTY('InstanceDefaultLogPath'))", connection)
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return False
                    dataPath = Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture).Trim()
                    logPath = Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture).Trim()
                End Using
            End Using
            Return dataPath.Length > 0 AndAlso logPath.Length > 0
        Catch
            dataPath = String.Empty
            logPath = String.Empty
            Return False
        End Try
    End Function

    ''' <summary>
    ''' SqlExceptions without a listed number, and all non-SQL exceptions, propagate from the first
    ''' attempt. The result of TryReadServerDefaultPaths is ignored: if it fails, the paths stay
    ''' empty and the second create becomes a plain CREATE DATABASE. A failure of the second create
    ''' propagates.
    ''' </summary>
    Friend Shared Sub CreateDatabase(connection As SqlConnection, databaseName As String, preferredDataFolder As String)
        Try
            Execute(connection, BuildCreateDatabaseSql(databaseName, preferredDataFolder, preferredDataFolder))
            ' Runs only after the create succeeded; it cannot throw because it swallows its own
            ' errors.
            EnableSnapshotReads(connection, databaseName)
            Return
        Catch failure As SqlException When ShouldRetryWithServerDefaultPaths(failure)
        End Try

        Dim dataPath As String = Nothing
        Dim logPath As String = Nothing
        TryReadServerDefaultPaths(connection, dataPath, logPath)
        Execute(connection, BuildCreateDatabaseSql(databaseName, dataPath, logPath))
        EnableSnapshotReads(connection, databaseName)
    End Sub

    ''' <summary>
    ''' Best-effort: turns on Snapshot Isolation and Read-Committed Snapshot for the new
    ''' database. A failure (for example a missing permission) is ignored.
    ''' </summary>
    Private Shared Sub EnableSnapshotReads(connection As SqlConnection, databaseName As String)
        ' The name is trimmed the same way as in BuildCreateDatabaseSql, and both ALTER statements
        ' run as one batch with a 30-second timeout.
        Try
            Using command As New SqlCommand(
                "ALTER DATABASE [" & BracketName((If(databaseName, String.Empty)).Trim()) & "] SET ALLOW_SNAPSHOT_ISOLATION ON; " &
                "ALTER DATABASE [" & BracketName((If(databaseName, String.Empty)).Trim()) & "] SET READ_COMMITTED_SNAPSHOT ON WITH NO_WAIT", connection)
                command.CommandTimeout = 30
                command.ExecuteNonQuery()
            End Using
        Catch
            ' Best-effort tuning only.
        End Try
    End Sub

    Friend Shared Function IsDatabaseAlreadyExists(failure As SqlException) As Boolean
        Return CollectSqlNumbers(failure).Contains(1801)
    End Function

    ''' <summary>
    ''' Returns distinct numbers, the top-level one first and then each error in order. A Nothing
    ''' exception gives an empty list, not Nothing.
    ''' </summary>
    Friend Shared Function CollectSqlNumbers(failure As SqlException) As List(Of Integer)
        Dim numbers As New List(Of Integer)
        If failure Is Nothing Then Return numbers
        If Not numbers.Contains(failure.Number) Then numbers.Add(failure.Number)
        For Each sqlError As SqlError In failure.Errors
            If Not numbers.Contains(sqlError.Number) Then numbers.Add(sqlError.Number)
        Next
        Return numbers
    End Function

    ''' <summary>
    ''' Reads the named database's sys.tables through a three-part name. A blank name returns False
    ''' without a query, and SQL errors are not caught here.
    ''' </summary>
    Friend Shared Function DatabaseHasSilaTables(connection As SqlConnection, databaseName As String) As Boolean
        Dim clean = (If(databaseName, String.Empty)).Trim()
        If clean.Length = 0 Then Return False
        Dim sql = "SELECT CASE WHEN EXISTS(SELECT 1 FROM [" & BracketName(clean) & "].sys.tables WHERE name IN (N'TblProgSetting')) THEN 1 ELSE 0 END"
        Using command As New SqlCommand(sql, connection)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Priority is 1801 first, then the path-retry numbers, then 262, 15247 or 229, and otherwise
    ''' existingMessage. For example, {5, 262} gives the path message. sqlNumbers must not be
    ''' Nothing.
    ''' </summary>
    Friend Shared Function BuildFailureMessage(sqlNumbers As List(Of Integer),
                                               codeText As String,
                                               existingMessage As String) As String
        If sqlNumbers.Contains(1801) Then
            Return "يوجد قاعدة بيانات بهذا الاسم من محاولة سابقة. اختر اسمًا آخر للقاعدة."
        End If
        Dim pathProblem = False
        For Each number In sqlNumbers
            If ShouldRetryWithServerDefaultPaths(number) Then pathProblem = True
        Next
        If pathProblem Then
            Return "تعذر إنشاء ملفات الشركة في مجلد البيانات. راجع مسؤول النظام لاختيار مجلد متاح للخادم."
        End If
        If sqlNumbers.Contains(262) OrElse sqlNumbers.Contains(15247) OrElse sqlNumbers.Contains(229) Then
            Return "حساب الاتصال لا يملك صلاحية إنشاء شركة جديدة. راجع مسؤول النظام."
        End If
        Return existingMessage
    End Function

    Private Shared Sub Execute(connection As SqlConnection, sql As String)
        Using command As New SqlCommand(sql, connection)
            ' Uses a 300-second timeout, well above the 30 seconds used in EnableSnapshotReads,
            ' for create statements.
            command.CommandTimeout = 300
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Escapes text for a bracketed identifier; for example, "a]b" becomes "a]]b".
    ''' </summary>
    Private Shared Function BracketName(name As String) As String
        Return name.Replace("]", "]]")
    End Function

    ''' <summary>
    ''' Escapes text for an N'...' literal; for example, "x'y" becomes "x''y".
    ''' </summary>
    Private Shared Function LiteralValue(value As String) As String
        Return value.Replace("'", "''")
    End Function

End Class
