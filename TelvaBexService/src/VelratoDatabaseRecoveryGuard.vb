' Recovers a company database whose transaction log cannot be reused while it waits on a log
' backup, by switching it to simple recovery, checkpointing it and shrinking its log files.
' IsLogBackupFull recognises that failure, and TryHealLogFull rebuilds a usable connection string
' from the failed connection before handing off to TryHealBeforeBackup, which can also be called
' on its own. That routine runs its checks in order: same server as the registry, not a system
' database, registered in dbo.COMPANY, an exclusive application lock, and server-side eligibility.
' It returns False at the first failed check or on any exception.
Imports System.Data.SqlClient

''' <summary>يعالج امتلاء سجل قاعدة الشركة لغياب نسخ السجل.</summary>
Public NotInheritable Class VelratoDatabaseRecoveryGuard
    Public Const CustomerMessage As String =
        "تعذر إصلاح سجل قاعدة الشركة تلقائيًا. تواصل مع فريق الدعم؛ لا تكرر الحفظ قبل التحقق من نتيجته."

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True only when some error in the collection has number 9002 and a message containing
    ''' LOG_BACKUP; a null exception gives False.
    ''' </summary>
    Public Shared Function IsLogBackupFull(ByVal failure As SqlException) As Boolean
        Return failure IsNot Nothing AndAlso
               failure.Errors.Cast(Of SqlError)().Any(Function(item) item.Number = 9002 AndAlso
                                                                  item.Message.IndexOf("LOG_BACKUP", StringComparison.OrdinalIgnoreCase) >= 0)
    End Function

    ''' <summary>
    ''' Only the failed connection's string is reused. The connection itself runs nothing. Once
    ''' opened, that string drops the password unless Persist Security Info is set, so it is taken
    ''' from the registry string when that names the same SQL login.
    ''' </summary>
    Public Shared Function TryHealLogFull(ByVal connection As SqlConnection,
                                          ByVal failure As SqlException,
                                          ByVal registryConnectionString As String) As Boolean
        ' Any other error, or no connection, means nothing is tried.
        If Not IsLogBackupFull(failure) OrElse connection Is Nothing Then Return False
        Dim company As New SqlConnectionStringBuilder(connection.ConnectionString)
        Dim registry As New SqlConnectionStringBuilder(registryConnectionString)
        If Not company.IntegratedSecurity AndAlso company.Password.Length = 0 AndAlso
           String.Equals(company.UserID, registry.UserID, StringComparison.OrdinalIgnoreCase) Then company.Password = registry.Password
        Return TryHealBeforeBackup(company.ConnectionString, registryConnectionString)
    End Function

    Public Shared Function TryHealBeforeBackup(ByVal companyConnectionString As String,
                                               ByVal registryConnectionString As String) As Boolean
        Try
            Dim company As New SqlConnectionStringBuilder(companyConnectionString)
            Dim registry As New SqlConnectionStringBuilder(registryConnectionString)
            Dim databaseName = company.InitialCatalog

            ' Both strings must name a database, and their DataSource values must match after
            ' trimming, ignoring case; two spellings of the same server are rejected.
            If String.IsNullOrWhiteSpace(databaseName) OrElse
               String.IsNullOrWhiteSpace(registry.InitialCatalog) OrElse
               Not String.Equals(company.DataSource.Trim(),
                                 registry.DataSource.Trim(),
                                 StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If

            ' The eligibility query below also requires database_id above 4.
            If {"master", "model", "msdb", "tempdb"}.Contains(databaseName,
                                                              StringComparer.OrdinalIgnoreCase) Then
                Return False
            End If

            Using registryDb As New SqlConnection(registryConnectionString)
                registryDb.Open()
                Using registerCmd As New SqlCommand(
                    "IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NULL SELECT 0 ELSE SELECT COUNT_BIG(*) FROM dbo.COMPANY WHERE databasename=@database;",
                    registryDb)
                    registerCmd.CommandTimeout = 8
                    registerCmd.Parameters.Add("@database", SqlDbType.NVarChar, 128).Value = databaseName
                    ' A registry without a dbo.COMPANY table returns 0, so the database counts as
                    ' unregistered.
                    If Convert.ToInt64(registerCmd.ExecuteScalar()) = 0 Then Return False
                End Using
            End Using

            ' The admin session works from master with the company credentials. Pooling is off so
            ' that disposing the connection ends the session and releases the session-owned lock,
            ' and Enlist keeps it out of any ambient transaction.
            company.InitialCatalog = "master"
            company.Pooling = False
            company.Enlist = False

            Using admin As New SqlConnection(company.ConnectionString)
                admin.Open()

                Using lockCmd As New SqlCommand(
                    "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@resource,@LockMode=N'Exclusive',@LockOwner=N'Session',@LockTimeout=0; SELECT @r;",
                    admin)
                    ' The lock name is per database and the timeout is zero, so a second
                    ' concurrent heal of the same database gets a negative result at once and
                    ' stops.
                    lockCmd.Parameters.Add("@resource", SqlDbType.NVarChar, 255).Value = "Velrato.LogFullRecovery/" & databaseName
                    If Convert.ToInt32(lockCmd.ExecuteScalar()) < 0 Then Return False
                End Using

                Using eligibleCmd As New SqlCommand(
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.databases WHERE name=@database AND database_id>4 AND state_desc=N'ONLINE' AND is_read_only=0 AND recovery_model_desc=N'FULL' AND log_reuse_wait_desc=N'LOG_BACKUP') AND NOT EXISTS(SELECT 1 FROM msdb.dbo.backupset WHERE database_name=@database AND type=N'L' AND backup_finish_date>=DATEADD(day,-30,GETDATE())) THEN 1 ELSE 0 END;",
                    admin)
                    eligibleCmd.CommandTimeout = 8
                    eligibleCmd.Parameters.Add("@database", SqlDbType.NVarChar, 128).Value = databaseName
                    ' The database must be online, writable, in FULL recovery with its log waiting
                    ' on LOG_BACKUP, and have no log backup in msdb finished within 30 days;
                    ' otherwise it is left alone.
                    If Convert.ToInt32(eligibleCmd.ExecuteScalar()) <> 1 Then Return False
                End Using

                ' ALTER DATABASE cannot take the name as a parameter, so it is bracket-quoted with
                ' any "]" doubled.
                Dim q = "[" & databaseName.Replace("]", "]]") & "]"
                Using switchCmd As New SqlCommand("ALTER DATABASE " & q & " SET RECOVERY SIMPLE WITH NO_WAIT;", admin)
                    switchCmd.CommandTimeout = 15
                    switchCmd.ExecuteNonQuery()
                End Using

                ' sys.database_files and DBCC SHRINKFILE act on the current database, so the
                ' session must move into the company database first.
                admin.ChangeDatabase(databaseName)
                ' Under simple recovery CHECKPOINT lets the log truncate, and then each log file
                ' (type 1) is shrunk toward 256 MB, with the statements built from the file ids
                ' found.
                Using recoverCmd As New SqlCommand(
                    "CHECKPOINT; DECLARE @sql nvarchar(max)=N''; SELECT @sql=@sql+N'DBCC SHRINKFILE ('+CONVERT(nvarchar(12),file_id)+N',256) WITH NO_INFOMSGS;' FROM sys.database_files WHERE type=1; EXEC sys.sp_executesql @sql;",
                    admin)
                    recoverCmd.CommandTimeout = 30
                    recoverCmd.ExecuteNonQuery()
                End Using
                ' The database is left in SIMPLE recovery.
                Return True
            End Using
        Catch ex As Exception
            ' Every failure, including one after the recovery switch, gives False without
            ' rethrowing, and the switch is not undone.
            Return False
        End Try
    End Function
End Class
