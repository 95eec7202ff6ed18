' Decides from the company database's main-device claim whether the resident service is alive and
' licensed to back up, caching that verdict for five minutes per database. A clean close uses the
' verdict to skip its blocking backup when the last service backup falls inside the configured
' interval. The login path can seed the cache through RememberStartupSnapshot so the first check
' needs no query. A separate guard recovers a registered full-recovery company database whose log
' is full waiting on a log backup: it takes a per-database app lock, switches the database to
' simple recovery and shrinks its log files.
Imports System.Data.SqlClient

''' <summary>Default backup owner gate for normal sessions.</summary>
Friend NotInheritable Class SilaMainDeviceBackupGate
    ''' <summary>
    ''' The cached verdict counts only while _checkedDatabase matches the current database and
    ''' _checkedUtc is under five minutes old; both writers below set all three fields together.
    ''' </summary>
    Private Shared _serviceBacksUp As Boolean
    Private Shared _checkedUtc As Date = Date.MinValue
    Private Shared _checkedDatabase As String = String.Empty

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the cached verdict on a hit; otherwise it reads the claim, stores the
    ''' alive-and-allowed result and restamps the cache. For example, a check at 10:00 and another
    ''' at 10:04 on the same database reuse the first answer, while a check at 10:05 or on another
    ''' database reads again. A failure returns False and leaves the cache as it was.
    ''' </summary>
    Public Shared Function ServiceBacksUpThisCompany() As Boolean
        Try
            If TelvaBexModule.OBJ Is Nothing OrElse TelvaBexModule.OBJ.SQLconn Is Nothing OrElse
               String.IsNullOrWhiteSpace(TelvaBexModule.OBJ.SQLconn.Database) Then Return False
            Dim database As String = TelvaBexModule.OBJ.SQLconn.Database
            If String.Equals(database, _checkedDatabase, StringComparison.OrdinalIgnoreCase) AndAlso
               Date.UtcNow - _checkedUtc < TimeSpan.FromMinutes(5) Then Return _serviceBacksUp
            Dim claim As SilaMainDeviceClaimSnapshot = SilaMainDeviceClaimRepository.Read(TelvaBexModule.OBJ.SQLconn.ConnectionString)
            ' Liveness is judged against the database server's clock carried in the snapshot, so
            ' this machine's clock does not enter the decision.
            _serviceBacksUp = SilaMainDeviceClaimPolicy.IsServiceAlive(claim, claim.DatabaseUtcNow) AndAlso
                              SilaMainDeviceClaimPolicy.BackupAllowed(claim.LicenseKind)
            _checkedDatabase = database
            _checkedUtc = Date.UtcNow
            Return _serviceBacksUp
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the same rule as ServiceBacksUpThisCompany to a snapshot already read at login, so a
    ''' call within the next five minutes needs no query. A blank database or a Nothing claim leaves
    ''' the cache untouched.
    ''' </summary>
    Friend Shared Sub RememberStartupSnapshot(database As String, claim As SilaMainDeviceClaimSnapshot)
        Try
            If String.IsNullOrWhiteSpace(database) OrElse claim Is Nothing Then Return
            _serviceBacksUp = SilaMainDeviceClaimPolicy.IsServiceAlive(claim, claim.DatabaseUtcNow) AndAlso
                              SilaMainDeviceClaimPolicy.BackupAllowed(claim.LicenseKind)
            _checkedDatabase = database
            _checkedUtc = Date.UtcNow
        Catch
        End Try
    End Sub
End Class

''' <summary>Clean-close gate: skip the blocking exit backup when the verified company service
''' backed up recently (interval from TblProgSetting, default 24h).</summary>
Friend NotInheritable Class SilaMainDeviceExitBackupGate
    Private Const DefaultIntervalHours As Integer = 24

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True only when the service backs up this company, the claim table exists, a last backup time
    ''' is recorded, and that time is recent for the configured interval. The claim is re-read on
    ''' each call, so LastBackupUtc is current even while the gate verdict comes from the cache. Any
    ''' failure returns False, which keeps the exit backup.
    ''' </summary>
    Public Shared Function SkipExitBackup() As Boolean
        Try
            If Not SilaMainDeviceBackupGate.ServiceBacksUpThisCompany() Then Return False
            If TelvaBexModule.OBJ Is Nothing OrElse TelvaBexModule.OBJ.SQLconn Is Nothing OrElse
               String.IsNullOrWhiteSpace(TelvaBexModule.OBJ.SQLconn.ConnectionString) Then Return False
            Dim claim As SilaMainDeviceClaimSnapshot = SilaMainDeviceClaimRepository.Read(TelvaBexModule.OBJ.SQLconn.ConnectionString)
            If claim Is Nothing OrElse Not claim.TableReady OrElse Not claim.LastBackupUtc.HasValue Then Return False
            Dim intervalHours As Integer = ReadBackupIntervalHours(TelvaBexModule.OBJ.SQLconn.ConnectionString)
            Return VelratoServiceJobKinds.IsRecentBackup(claim.LastBackupUtc, intervalHours, claim.DatabaseUtcNow)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes the interval from the first TblProgSetting row whose ProgGroupNo is 0 or NULL. The SQL
    ''' itself returns 24 when the table or column is missing. No row (Nothing), a NULL value
    ''' (DBNull) and any error also give 24.
    ''' </summary>
    Private Shared Function ReadBackupIntervalHours(companyConnection As String) As Integer
        Try
            Using conn As New SqlConnection(companyConnection)
                conn.Open()
                Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'BackupIntervalHours') IS NULL BEGIN SELECT " & DefaultIntervalHours & "; RETURN; END SELECT TOP(1) BackupIntervalHours FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0", conn)
                    Dim value = cmd.ExecuteScalar()
                    If value Is Nothing OrElse IsDBNull(value) Then Return DefaultIntervalHours
                    Return Convert.ToInt32(value)
                End Using
            End Using
        Catch
            Return DefaultIntervalHours
        End Try
    End Function
End Class

''' <summary>Forward-healing guard for compact-ready full-recovery company databases.</summary>
Public NotInheritable Class SilaDatabaseRecoveryGuard
    Public Const CustomerMessage As String = "تعذر إصلاح سجل قاعدة الشركة تلقائيًا. تواصل مع سيلا؛ لا تكرر الحفظ قبل التحقق من نتيجته."

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Matches SQL Server error 9002 (log full) only when the message names LOG_BACKUP, so a log
    ''' that is full for any other reason is not treated as healable.
    ''' </summary>
    Public Shared Function IsLogBackupFull(failure As SqlException) As Boolean
        Return failure IsNot Nothing AndAlso failure.Errors.Cast(Of SqlError)() _
            .Any(Function(item) item.Number = 9002 AndAlso
                 item.Message.IndexOf("LOG_BACKUP", StringComparison.OrdinalIgnoreCase) >= 0)
    End Function

    ''' <summary>
    ''' Only a log-backup-full error on a non-Nothing connection proceeds to TryHealBeforeBackup,
    ''' with the company string given a usable password.
    ''' </summary>
    Public Shared Function TryHealLogFull(connection As SqlConnection, failure As SqlException,
                                          registryConnectionString As String) As Boolean
        If Not IsLogBackupFull(failure) OrElse connection Is Nothing Then Return False
        ' Once opened, the connection's string drops the password unless Persist Security Info is
        ' set, so it is taken from the registry string when that names the same SQL login.
        Dim company As New SqlConnectionStringBuilder(connection.ConnectionString)
        Dim registry As New SqlConnectionStringBuilder(registryConnectionString)
        If Not company.IntegratedSecurity AndAlso company.Password.Length = 0 AndAlso
           String.Equals(company.UserID, registry.UserID, StringComparison.OrdinalIgnoreCase) Then company.Password = registry.Password
        Return TryHealBeforeBackup(company.ConnectionString, registryConnectionString)
    End Function

    ''' <summary>
    ''' Heals only when every gate passes, in this order: same server as the registry, not a system
    ''' database, listed in the registry's COMPANY table, the app lock won, and the eligibility
    ''' query true. Returns True only after both the recovery switch and the shrink have run.
    ''' </summary>
    Public Shared Function TryHealBeforeBackup(companyConnectionString As String,
                                               registryConnectionString As String) As Boolean
        Try
            Dim company As New SqlConnectionStringBuilder(companyConnectionString)
            Dim registry As New SqlConnectionStringBuilder(registryConnectionString)
            Dim database As String = company.InitialCatalog
            ' DataSource is compared trimmed and case-insensitively, so "srv\sql " matches
            ' "SRV\SQL", but an alias and an IP address for the same server do not match.
            If String.IsNullOrWhiteSpace(database) OrElse String.IsNullOrWhiteSpace(registry.InitialCatalog) OrElse
               Not String.Equals(company.DataSource.Trim(), registry.DataSource.Trim(), StringComparison.OrdinalIgnoreCase) Then Return False
            If {"master", "model", "msdb", "tempdb"}.Contains(database, StringComparer.OrdinalIgnoreCase) Then Return False

            Using registryConnection As New SqlConnection(registryConnectionString)
                registryConnection.Open()
                Using check As New SqlCommand(
                    "IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NULL SELECT 0 ELSE SELECT COUNT_BIG(*) FROM dbo.COMPANY WHERE databasename=@database;", registryConnection)
                    check.CommandTimeout = 8
                    check.Parameters.Add("@database", SqlDbType.NVarChar, 128).Value = database
                    If Convert.ToInt64(check.ExecuteScalar()) = 0 Then Return False
                End Using
            End Using

            ' Works from master because the target's recovery model is being altered. With pooling
            ' off, disposal ends the session and releases the session-owned app lock. With Enlist
            ' off, ALTER DATABASE stays out of any ambient transaction.
            company.InitialCatalog = "master"
            company.Pooling = False
            company.Enlist = False
            Using connection As New SqlConnection(company.ConnectionString)
                connection.Open()
                Using lockCommand As New SqlCommand("DECLARE @r int; " &
                    "EXEC @r=sys.sp_getapplock @Resource=@resource,@LockMode=N'Exclusive',@LockOwner=N'Session',@LockTimeout=0; " &
                    "SELECT @r;", connection)
                    lockCommand.Parameters.Add("@resource", SqlDbType.NVarChar, 255).Value =
                        "Sila.LogFullRecovery/" & database
                    ' A zero timeout makes the lock request fail at once while another session
                    ' heals the same database. A negative result means not granted, so a
                    ' concurrent caller gives up instead of waiting.
                    If Convert.ToInt32(lockCommand.ExecuteScalar()) < 0 Then Return False
                End Using

                ' Eligible means a user database (id above 4) that is online, writable, in FULL
                ' recovery and waiting on a log backup, with no log backup finished in the last 30
                ' days.
                Using eligibility As New SqlCommand(
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.databases WHERE name=@database AND database_id>4 " &
                    "AND state_desc=N'ONLINE' AND is_read_only=0 AND recovery_model_desc=N'FULL' " &
                    "AND log_reuse_wait_desc=N'LOG_BACKUP') AND NOT EXISTS(SELECT 1 FROM msdb.dbo.backupset " &
                    "WHERE database_name=@database AND type=N'L' AND backup_finish_date>=DATEADD(day,-30,GETDATE())) " &
                    "THEN 1 ELSE 0 END;", connection)
                    eligibility.CommandTimeout = 8
                    eligibility.Parameters.Add("@database", SqlDbType.NVarChar, 128).Value = database
                    If Convert.ToInt32(eligibility.ExecuteScalar()) <> 1 Then Return False
                End Using

                ' A database name cannot be a parameter here, so it is bracketed with "]" doubled;
                ' for example, a]b becomes [a]]b].
                Dim identifier As String = "[" & database.Replace("]", "]]") & "]"
                Using alterCommand As New SqlCommand(
                    "ALTER DATABASE " & identifier & " SET RECOVERY SIMPLE WITH NO_WAIT;", connection)
                    alterCommand.CommandTimeout = 15
                    alterCommand.ExecuteNonQuery()
                End Using

                ' Switches into the company database so sys.database_files lists its own files.
                ' CHECKPOINT runs first so simple recovery can free the log before the shrink.
                connection.ChangeDatabase(database)
                ' Emits one shrink per log file (type 1) with a 256 MB target; for example,
                ' file_id 2 gives DBCC SHRINKFILE (2,256).
                Using shrinkCommand As New SqlCommand(
                    "CHECKPOINT; DECLARE @sql nvarchar(max)=N''; SELECT @sql=@sql+N'DBCC SHRINKFILE (" &
                    "'+CONVERT(nvarchar(12),file_id)+N',256) WITH NO_INFOMSGS;' FROM sys.database_files " &
                    "WHERE type=1; EXEC sys.sp_executesql @sql;", connection)
                    shrinkCommand.CommandTimeout = 30
                    shrinkCommand.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine("Sila log recovery unavailable: " & ex.GetType().Name)
            Return False
        End Try
    End Function
End Class
