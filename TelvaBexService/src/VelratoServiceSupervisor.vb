' Runs a timer loop that keeps TelvaBex.exe child processes running for company databases and
' publishes a status file after each tick. In the ordinary mode, each tick lists the databases in
' the company registry and claims or renews this device's main-device claim on each one. For each
' owned database it starts a child if there is work for it, queues one backup check on a separate
' task, and tries to switch on read committed snapshot. In branch-only mode, each tick serves only
' the databases of the local branch profiles, as local-copy-only children. The set of owned
' databases and the per-company errors are guarded by _gate; Start begins the loop, Stop ends it
' and releases every claim, and RunOnce performs a single tick.
Imports System.Data.SqlClient
Imports System.Threading

Friend NotInheritable Class VelratoServiceSupervisor

    ''' <summary>
    ''' The delay begins after a tick finishes, so ticks start every 30 seconds plus however long a
    ''' tick takes.
    ''' </summary>
    Public Shared ReadOnly TickEvery As TimeSpan = TimeSpan.FromSeconds(30)
    ''' <summary>
    ''' How long a cached NeedsCompanyProcess answer is reused before the company database is
    ''' queried again.
    ''' </summary>
    Friend Shared NeedRecheck As TimeSpan = TimeSpan.FromMinutes(5)
    ''' <summary>
    ''' The minimum gap between two backup checks queued for the same database.
    ''' </summary>
    Friend Shared BackupRecheck As TimeSpan = TimeSpan.FromMinutes(5)

    Private ReadOnly _installRoot As String
    ''' <summary>
    ''' Holds one entry per database that has ever had a child. StopChild clears only the process,
    ''' so the entry stays and its failure count and back-off survive a stop. Keys compare
    ''' case-insensitively, like every dictionary here.
    ''' </summary>
    Private ReadOnly _children As New Dictionary(Of String, ChildEntry)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Holds the databases whose main-device claim this device currently holds. It drives the
    ''' status labels, the power policy and the claim releases.
    ''' </summary>
    Private ReadOnly _owned As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Maps each database to the time of its last NeedsCompanyProcess check and the answer given.
    ''' </summary>
    Private ReadOnly _needCache As New Dictionary(Of String, KeyValuePair(Of Date, Boolean))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Holds the time each database last had a backup check queued.
    ''' </summary>
    Private ReadOnly _backupChecked As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The status object for each database is reused across backup runs, so fields set by an
    ''' earlier success survive a later failure.
    ''' </summary>
    Private ReadOnly _backupStatus As New Dictionary(Of String, VelratoServiceCompanyStatus)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Holds the latest failure text for each database. It takes precedence over the ownership
    ''' label in the status, is cleared by a successful claim or renewal, and is pruned when the
    ''' database leaves the registry.
    ''' </summary>
    Private ReadOnly _companyErrors As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _gate As New Object()
    Private _cancellation As CancellationTokenSource
    Private _loop As Task
    ''' <summary>
    ''' Starts out completed so that the first QueueBackupCheck can run. No new backup task is
    ''' started while this one is still running.
    ''' </summary>
    Private _backupTask As Task = Task.CompletedTask
    Private ReadOnly _status As New VelratoServiceSupervisorStatus()
    Private ReadOnly _version As String
    ''' <summary>
    ''' Records whether sleep is currently disabled, so that DisableSleep and RestoreSleep are each
    ''' called only on a change of state.
    ''' </summary>
    Private _powerApplied As Boolean
    ''' <summary>
    ''' Holds the configuration of the last ordinary tick, so that claims can be released through
    ''' the same connection strings after a switch to branch-only mode.
    ''' </summary>
    Private _ordinaryConfig As VelratoServiceConnectionConfig

    Public Sub New(installRoot As String)
        _installRoot = installRoot
        ' The assembly version is sent with each claim and shown in the status.
        _version = GetType(VelratoServiceSupervisor).Assembly.GetName().Version.ToString()
        _status.Version = _version
        _status.InstallRoot = installRoot
    End Sub

    Public ReadOnly Property ChildExecutable As String
        Get
            Return System.IO.Path.Combine(_installRoot, "TelvaBex.exe")
        End Get
    End Property

    Public Sub Start()
        ' Each Start creates a new token source, and the loop below captures its token.
        _cancellation = New CancellationTokenSource()
        Dim token = _cancellation.Token
        VelratoServicePaths.WriteLog("service", "START version=" & _version & " root=" & _installRoot)
        ' Cancellation is checked only between ticks, so a running tick always finishes. A tick
        ' that throws is logged and the loop goes on.
        _loop = Task.Run(Async Function()
                             While Not token.IsCancellationRequested
                                 Try
                                     Tick()
                                 Catch ex As Exception
                                     VelratoServicePaths.WriteLog("service", "TICK_FAILED " & ex.GetType().Name & ": " & ex.Message & FirstStackLine(ex))
                                 End Try

                                 Try
                                     ' A cancelled delay throws OperationCanceledException, which
                                     ' ends the loop at once instead of waiting out the 30
                                     ' seconds.
                                     Await Task.Delay(TickEvery, token).ConfigureAwait(False)
                                 Catch canceled As OperationCanceledException
                                     Exit While
                                 End Try
                             End While
                         End Function)
    End Sub

    Public Sub [Stop]()
        Try
            If _cancellation IsNot Nothing Then _cancellation.Cancel()
            ' Waits for the loop to finish its current tick. Errors while cancelling or waiting are
            ' ignored, so children are still stopped and claims released.
            If _loop IsNot Nothing Then _loop.Wait()
        Catch
        End Try

        ' Children are stopped first. Then every claim still held is released, using a freshly
        ' loaded configuration, and a failed release does not stop the others.
        StopAllChildren("service_stop")
        Dim config = VelratoServiceConnectionConfig.Load()
        SyncLock _gate
            For Each database In _owned.ToList()
                Try
                    SilaMainDeviceClaimRepository.Release(config.CompanyConnectionString(database),
                                                          SilaMainDeviceIdentity.Fingerprint,
                                                          "service")
                Catch
                End Try
            Next
            _owned.Clear()
        End SyncLock
        ' _owned is empty by now, so this call restores sleep if it had been disabled.
        UpdatePowerPolicy(False)
        _status.State = "متوقفة"
        _status.UpdatedUtc = DateTime.UtcNow
        VelratoServicePaths.WriteJson(VelratoServicePaths.SupervisorStatusFile, _status)
        VelratoServicePaths.WriteLog("service", "STOP")
    End Sub

    ''' <summary>
    ''' Runs one tick synchronously. With waitForBackup it also waits for the backup task that this
    ''' tick queued, or one still running from before.
    ''' </summary>
    Public Sub RunOnce(Optional waitForBackup As Boolean = True)
        Tick()
        If waitForBackup Then _backupTask.Wait()
    End Sub

    Private Sub Tick()
        Dim config = VelratoServiceConnectionConfig.Load()
        ' The update lock file pauses the service. Claims are still renewed while paused, but no
        ' child is started.
        Dim paused = System.IO.File.Exists(VelratoServicePaths.UpdateLockPath(_installRoot))
        ' Branch-only mode first gives up every claim the ordinary mode holds, and then serves
        ' only the branch copies.
        If config.BranchOnly Then
            ReleaseOrdinaryOwnership()
            TickBranchOnly(paused)
            Return
        End If
        _ordinaryConfig = config

        Dim companies As List(Of String)
        Try
            ' If the registry cannot be read, only the local copies are served, with none marked
            ' as covered. Claims are not renewed and company children are not stopped during this
            ' tick.
            companies = ListCompanies(config)
        Catch ex As Exception
            ServeLocalCopies(paused, LocalCopyDatabases(), New List(Of String)())
            _status.State = "تعذر الوصول إلى قاعدة الشركات «" & config.RegistryDatabase &
                            "» على «" & config.ServerName & "»: " & Describe(ex)
            _status.UpdatedUtc = DateTime.UtcNow
            VelratoServicePaths.WriteJson(VelratoServicePaths.SupervisorStatusFile, _status)
            Return
        End Try

        ' Pausing stops every child up front. The loop below still keeps the claims alive so that
        ' ownership survives the update.
        If paused Then StopAllChildren("update_lock")

        ' The fallback is DefaultCompany when the registry lists it, otherwise the first listed
        ' database. For example, with companies A and B and DefaultCompany X, the fallback is A.
        Dim fallback = If(companies.Contains(config.DefaultCompany, StringComparer.OrdinalIgnoreCase),
                          config.DefaultCompany,
                          companies.FirstOrDefault())
        Dim copies = LocalCopyDatabases()
        Dim covered = New List(Of String)()
        For Each database In companies
            Try
                Dim connectionString = config.CompanyConnectionString(database)
                ' When the claim is not held, the company child is stopped, unless the database is
                ' also a branch copy; ServeLocalCopies then runs that one as local-copy-only.
                If Not ClaimOrRenew(connectionString, database) Then
                    If Not copies.Contains(database, StringComparer.OrdinalIgnoreCase) Then
                        StopChild(database, "not_owner")
                    End If
                    Continue For
                End If
                ' While paused, an owned company gets no child, backup or snapshot work.
                If paused Then Continue For

                ' The fallback company always gets a child carrying the offsite flag, unless
                ' NoOffsite is set, even when it has no other work.
                Dim offsite = String.Equals(database, fallback, StringComparison.OrdinalIgnoreCase) AndAlso
                              Not config.NoOffsite
                If offsite OrElse NeedsCompanyProcess(connectionString, database) Then
                    EnsureChild(database, If(offsite, "--with-offsite", String.Empty))
                    ' Covered databases already have a company child, so ServeLocalCopies will not
                    ' switch them to local-copy-only flags.
                    covered.Add(database)
                ElseIf Not copies.Contains(database, StringComparer.OrdinalIgnoreCase) Then
                    StopChild(database, "no_main_device_work")
                End If

                ' Backup and snapshot work is reached only for owned databases while not paused.
                QueueBackupCheck(config, database)
                TrySnapshotWhenQuiet(connectionString, database)
            Catch ex As Exception
                ' The failure is recorded for this company only, and the loop moves on to the next
                ' one.
                NoteCompanyStepFailed(database, ex)
            End Try
        Next
        ' The returned list holds every uncovered branch copy, including those not started because
        ' of a pause or a failed start.
        Dim localServed = ServeLocalCopies(paused, copies, covered)

        ' The keys are copied to a list first. Any child whose database is neither in the registry
        ' nor served as a local copy is stopped.
        For Each database In _children.Keys.Where(Function(childDatabase)
                                                     Return Not companies.Contains(childDatabase,
                                                                                   StringComparer.OrdinalIgnoreCase) AndAlso
                                                            Not localServed.Contains(childDatabase,
                                                                                     StringComparer.OrdinalIgnoreCase)
                                                 End Function).ToList()
            Try
                StopChild(database, "removed_from_registry")
            Catch ex As Exception
                NoteCompanyStepFailed(database, ex)
            End Try
        Next

        SyncLock _gate
            ' Databases that have left the registry are dropped from _owned without calling
            ' Release.
            For Each ownedDatabase In _owned.Where(Function(database) Not companies.Contains(database, StringComparer.OrdinalIgnoreCase)).ToList()
                _owned.Remove(ownedDatabase)
            Next
            For Each failedDatabase In _companyErrors.Keys.
                    Where(Function(database) Not companies.Contains(database, StringComparer.OrdinalIgnoreCase)).ToList()
                _companyErrors.Remove(failedDatabase)
            Next
        End SyncLock
        ' Called after ownership has been settled for this tick, so that sleep stays disabled only
        ' while at least one database is owned and the service is not paused.
        UpdatePowerPolicy(paused)

        ' Each registry database gets one label: its recorded error first, then an owned label
        ' that also shows whether a child process exists, and otherwise a label for a claim held
        ' by another device.
        Dim statusCompanies = New List(Of String)()
        For Each database In companies
            Dim failure As String = Nothing
            If _companyErrors.TryGetValue(database, failure) Then
                statusCompanies.Add(database & " [تعذر: " & failure & "]")
            ElseIf _owned.Contains(database) Then
                statusCompanies.Add(database & If(_children.ContainsKey(database) AndAlso _children(database).Process IsNot Nothing,
                                                  " [رئيسي، يعمل]",
                                                  " [رئيسي]"))
            Else
                statusCompanies.Add(database & " [جهاز آخر]")
            End If
        Next
        ' Branch copies that are not in the registry are listed after the registry companies.
        For Each database In localServed.
                Where(Function(childDatabase) Not companies.Contains(childDatabase, StringComparer.OrdinalIgnoreCase))
            statusCompanies.Add(database & If(_children.ContainsKey(database) AndAlso _children(database).Process IsNot Nothing,
                                              " [نسخة الفرع المحلية، تعمل]",
                                              " [نسخة الفرع المحلية]"))
        Next
        _status.State = If(paused, "تحديث البرنامج جارٍ؛ خدمات الشركات متوقفة مؤقتًا.", "تعمل")
        _status.Companies = statusCompanies.ToArray()
        _status.UpdatedUtc = DateTime.UtcNow
        VelratoServicePaths.WriteJson(VelratoServicePaths.SupervisorStatusFile, _status)
    End Sub

    ''' <summary>
    ''' Empties _owned under the lock and releases the claims outside it. When nothing is owned it
    ''' returns at once, so repeated branch-only ticks do nothing here. With no saved configuration,
    ''' the claims are only forgotten and not released.
    ''' </summary>
    Private Sub ReleaseOrdinaryOwnership()
        Dim databases As List(Of String)
        Dim config As VelratoServiceConnectionConfig
        SyncLock _gate
            databases = _owned.ToList()
            _owned.Clear()
        End SyncLock
        If databases.Count = 0 Then Return

        config = _ordinaryConfig
        For Each database In databases
            Try
                If config IsNot Nothing Then
                    SilaMainDeviceClaimRepository.Release(config.CompanyConnectionString(database),
                                                          SilaMainDeviceIdentity.Fingerprint,
                                                          "service")
                End If
            Catch
            End Try
        Next
        _ordinaryConfig = Nothing
        UpdatePowerPolicy(False)
        VelratoServicePaths.WriteLog("service", "BRANCH_ONLY_AFTER_ORDINARY released=" & databases.Count)
    End Sub

    ' Branch-only mode starts no offsite process and never reads the
    ' company registry; it serves the local branch copies only.
    Private Sub TickBranchOnly(paused As Boolean)
        ' The branch-only mark is set again on every branch-only tick.
        VelratoServicePaths.SetBranchOnlyMark(True)
        Dim branchDatabases As New List(Of String)()
        Try
            ' Databases are de-duplicated case-insensitively. If listing the profiles fails, the
            ' list keeps what was read so far, and any children whose databases are missing from
            ' it are stopped below.
            For Each profile In VelratoBranchProfileStore.ListAll()
                If Not branchDatabases.Contains(profile.CompanyDatabase, StringComparer.OrdinalIgnoreCase) Then
                    branchDatabases.Add(profile.CompanyDatabase)
                End If
            Next
        Catch ex As Exception
            VelratoServicePaths.WriteLog("service", "BRANCH_PROFILE_FAILED " & ex.GetType().Name)
        End Try

        If paused Then StopAllChildren("update_lock")

        Dim localServed As New List(Of String)()
        For Each database In branchDatabases
            ' The role is computed with the same fixed arguments for every database, so all branch
            ' databases get the same role.
            Dim role = VelratoServiceBranchPolicy.RoleFor(True, True)
            If role = VelratoServiceCompanyRole.LocalCopyOnly Then
                Try
                    If Not paused Then EnsureChild(database, "--local-copy-only")
                Catch ex As Exception
                    NoteCompanyStepFailed(database, ex)
                End Try
                ' The database is listed even while paused or after a failed start; only the
                ' running indicator tells these cases apart.
                localServed.Add(database & If(_children.ContainsKey(database) AndAlso _children(database).Process IsNot Nothing,
                                              " [نسخة الفرع المحلية، تعمل]",
                                              " [نسخة الفرع المحلية]"))
            End If
        Next

        ' This also stops any company children left from the ordinary mode whose databases are not
        ' branch copies.
        For Each database In _children.Keys.Where(Function(childDatabase)
                                                     Return Not branchDatabases.Contains(childDatabase,
                                                                                         StringComparer.OrdinalIgnoreCase)
                                                 End Function).ToList()
            Try
                StopChild(database, "no_local_copy")
            Catch ex As Exception
                NoteCompanyStepFailed(database, ex)
            End Try
        Next

        _status.State = If(paused, "تحديث البرنامج جارٍ؛ خدمات الشركات متوقفة مؤقتًا.", "تعمل")
        _status.Companies = localServed.ToArray()
        _status.UpdatedUtc = DateTime.UtcNow
        VelratoServicePaths.WriteJson(VelratoServicePaths.SupervisorStatusFile, _status)
    End Sub

    ' Company databases of the local branch profiles, served as local copies.
    Private Shared Function LocalCopyDatabases() As List(Of String)
        ' If listing fails partway, the databases collected before the failure are returned.
        Dim databases As New List(Of String)()
        Try
            For Each profile In VelratoBranchProfileStore.ListAll()
                If Not databases.Contains(profile.CompanyDatabase, StringComparer.OrdinalIgnoreCase) Then
                    databases.Add(profile.CompanyDatabase)
                End If
            Next
        Catch ex As Exception
            VelratoServicePaths.WriteLog("service", "BRANCH_PROFILE_FAILED " & ex.GetType().Name)
        End Try
        Return databases
    End Function

    ' Starts local-copy-only children for the copies that no company
    ' process covers and returns those copies.
    Private Function ServeLocalCopies(paused As Boolean, copies As List(Of String),
                                      covered As List(Of String)) As List(Of String)
        ' A copy counts as served even when paused or when its start fails, so Tick does not stop
        ' it as removed from the registry.
        Dim running As New List(Of String)()
        For Each database In copies
            If covered.Contains(database, StringComparer.OrdinalIgnoreCase) Then Continue For
            running.Add(database)
            Try
                If Not paused Then EnsureChild(database, "--local-copy-only")
            Catch ex As Exception
                NoteCompanyStepFailed(database, ex)
            End Try
        Next
        Return running
    End Function

    ' One bad company must not abort the tick and strand later healthy
    ' companies; the failure becomes the company's displayed status.
    Private Sub NoteCompanyStepFailed(database As String, ex As Exception)
        ' Everything is swallowed, so a failure while logging cannot end the tick. Only the
        ' exception type name is stored as the displayed error.
        Try
            VelratoServicePaths.WriteLog("service", "COMPANY_STEP_FAILED " & database & " " & ex.GetType().Name & ": " & ex.Message)
            SyncLock _gate
                _companyErrors(database) = ex.GetType().Name
            End SyncLock
        Catch
        End Try
    End Sub

    Private Sub UpdatePowerPolicy(paused As Boolean)
        Try
            Dim owned As Integer
            SyncLock _gate
                owned = _owned.Count
            End SyncLock

            ' For example, with two owned databases and no pause, the first call disables sleep
            ' and later calls return at once; a later pause, or owning nothing, restores sleep
            ' once.
            If Not paused AndAlso owned > 0 Then
                If _powerApplied Then Return
                Dim detail = VelratoMainDevicePowerPolicy.DisableSleep()
                _powerApplied = True
                _status.PowerLine = "وضع السكون: متوقف على الجهاز الرئيسي"
                VelratoServicePaths.WriteLog("service", "POWER_SLEEP_DISABLED" &
                    If(detail.Length = 0, String.Empty, " " & detail))
            ElseIf _powerApplied AndAlso (paused OrElse owned = 0) Then
                Dim detail = VelratoMainDevicePowerPolicy.RestoreSleep()
                _powerApplied = False
                _status.PowerLine = String.Empty
                VelratoServicePaths.WriteLog("service", "POWER_SLEEP_RESTORED" &
                    If(detail.Length = 0, String.Empty, " " & detail))
            End If
        Catch ex As Exception
            ' If DisableSleep throws, _powerApplied stays False, so the call is tried again on the
            ' next update.
            VelratoServicePaths.WriteLog("service", "POWER_POLICY_FAILED " & ex.GetType().Name)
        End Try
    End Sub

    ' Read committed snapshot can only be switched on while no other
    ' session uses the database, so it is retried every ten minutes.
    Private ReadOnly _snapshotChecked As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
    Private Sub TrySnapshotWhenQuiet(cs As String, database As String)
        Dim last As Date
        ' For example, a check recorded at 12:00 makes the ticks at 12:05 return early; the first
        ' tick at or after 12:10 checks again.
        If _snapshotChecked.TryGetValue(database, last) AndAlso
           DateTime.UtcNow - last < TimeSpan.FromMinutes(10) Then Return
        ' The time is recorded before trying, so a failed attempt also waits ten minutes.
        _snapshotChecked(database) = DateTime.UtcNow
        Try
            ' With pooling off, this connection is truly closed on dispose and does not linger as
            ' an idle session in the database.
            Dim builder As New SqlConnectionStringBuilder(cs) With {.Pooling = False}
            Using dbConnection As New SqlConnection(builder.ConnectionString)
                dbConnection.Open()
                ' Snapshot isolation is switched on only while it is off, and any error from doing
                ' so is ignored.
                Using enable As New SqlCommand("IF (SELECT snapshot_isolation_state FROM sys.databases WHERE database_id=DB_ID())=0 ALTER DATABASE CURRENT SET ALLOW_SNAPSHOT_ISOLATION ON", dbConnection)
                    enable.CommandTimeout = 20
                    Try
                        enable.ExecuteNonQuery()
                    Catch
                    End Try
                End Using
                Using status As New SqlCommand("SELECT CONVERT(int,is_read_committed_snapshot_on) FROM sys.databases WHERE database_id=DB_ID()", dbConnection)
                    If Convert.ToInt32(status.ExecuteScalar()) = 1 Then
                        _snapshotChecked(database) = DateTime.UtcNow.AddHours(6)
                        Return
                    End If
                End Using
                ' Clears this process's idle pooled connections for the database, so they are not
                ' counted as other sessions below.
                SqlConnection.ClearPool(New SqlConnection(cs))
                ' Any other session in the database ends the attempt until the next window.
                Using active As New SqlCommand("SELECT COUNT(*) FROM sys.dm_exec_sessions WHERE database_id=DB_ID() AND session_id<>@@SPID", dbConnection)
                    If Convert.ToInt32(active.ExecuteScalar()) <> 0 Then Return
                End Using
                ' NO_WAIT makes the change fail at once instead of waiting when other users are
                ' connected; that error is swallowed by the outer Catch.
                Using alter As New SqlCommand("ALTER DATABASE CURRENT SET READ_COMMITTED_SNAPSHOT ON WITH NO_WAIT", dbConnection)
                    alter.CommandTimeout = 15
                    alter.ExecuteNonQuery()
                End Using
                VelratoServicePaths.WriteLog("service", "READ_COMMITTED_SNAPSHOT_ON " & database)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty list when the registry table is missing. Only non-blank names of databases
    ''' that exist on the server are kept, trimmed and de-duplicated case-insensitively. Errors
    ''' reach Tick, which then serves only the local copies.
    ''' </summary>
    Private Shared Function ListCompanies(config As VelratoServiceConnectionConfig) As List(Of String)
        Dim databases As New List(Of String)()
        Using connection As New SqlConnection(config.RegistryConnectionString())
            connection.Open()
            Using command As New SqlCommand("IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NOT NULL SELECT DISTINCT databasename FROM dbo.COMPANY WHERE ISNULL(databasename,N'')<>N'' AND DB_ID(databasename) IS NOT NULL", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim databaseName = Convert.ToString(reader.GetValue(0)).Trim()
                        If databaseName.Length > 0 AndAlso
                           Not databases.Contains(databaseName, StringComparer.OrdinalIgnoreCase) Then
                            databases.Add(databaseName)
                        End If
                    End While
                End Using
            End Using
        End Using
        Return databases
    End Function

    ''' <summary>
    ''' Returns True when this device holds the claim after the call. A held claim is renewed by a
    ''' heartbeat, and an Unavailable answer keeps ownership without clearing the recorded error. A
    ''' yielded or lost claim is dropped from _owned. A database not owned is claimed with TryClaim,
    ''' and a refused claim returns False without recording an error.
    ''' </summary>
    Private Function ClaimOrRenew(cs As String, database As String) As Boolean
        Dim fingerprint = SilaMainDeviceIdentity.Fingerprint
        Dim owned As Boolean
        SyncLock _gate
            owned = _owned.Contains(database)
        End SyncLock

        Try
            If owned Then
                Select Case SilaMainDeviceClaimRepository.Heartbeat(cs, fingerprint, "service", Nothing, Nothing)
                    Case VelratoMainDeviceHeartbeatResult.Renewed
                        SyncLock _gate
                            _companyErrors.Remove(database)
                        End SyncLock
                        Return True
                    Case VelratoMainDeviceHeartbeatResult.Unavailable
                        Return True
                    Case VelratoMainDeviceHeartbeatResult.Yielded
                        VelratoServicePaths.WriteLog("service", "YIELDED " & database)
                    Case Else
                        VelratoServicePaths.WriteLog("service", "LOST " & database)
                End Select
                SyncLock _gate
                    _owned.Remove(database)
                End SyncLock
                Return False
            End If

            If SilaMainDeviceClaimRepository.TryClaim(cs,
                                                      fingerprint,
                                                      SilaMainDeviceIdentity.MachineName,
                                                      "service",
                                                      _version) Then
                SyncLock _gate
                    _owned.Add(database)
                    _companyErrors.Remove(database)
                End SyncLock
                VelratoServicePaths.WriteLog("service", "CLAIMED " & database)
                Return True
            End If
        Catch ex As Exception
            ' After an exception, False is returned for this tick, but _owned is left as it was.
            ' SQL failures also clear every connection pool, so the next attempt opens new
            ' connections.
            VelratoServicePaths.WriteLog("service", "CLAIM_FAILED " & database & " " & Describe(ex))
            If TypeOf ex Is SqlException Then
                Try
                    SqlConnection.ClearAllPools()
                Catch
                End Try
            End If
            SyncLock _gate
                _companyErrors(database) = Describe(ex)
            End SyncLock
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A fresh cached answer is returned without a query. Otherwise the probes run in order and
    ''' stop at the first one that finds work: the web or store settings, the WhatsApp device, a
    ''' listening lab instrument, service jobs, or the cloud mailbox.
    ''' </summary>
    Private Function NeedsCompanyProcess(cs As String, database As String) As Boolean
        Dim cached As KeyValuePair(Of Date, Boolean)
        If _needCache.TryGetValue(database, cached) AndAlso
           (DateTime.UtcNow - cached.Key) < NeedRecheck Then
            Return cached.Value
        End If
        Dim needed As Boolean
        Try
            Using connection As New SqlConnection(cs)
                connection.Open()
                needed = Exists(connection, "velrato_web.Settings", "SELECT COUNT(*) FROM velrato_web.Settings WHERE Enabled=1") OrElse
                         Exists(connection, "velrato_store.Settings", "SELECT COUNT(*) FROM velrato_store.Settings WHERE Enabled=1") OrElse
                         Exists(connection, "dbo.TblWhatsAppDeviceConfig", "SELECT COUNT(*) FROM dbo.TblWhatsAppDeviceConfig") OrElse
                         Exists(connection, "dbo.TblLabInstrument", "SELECT COUNT(*) FROM dbo.TblLabInstrument WHERE Del=0 AND IsActive=1 AND IsListening=1 AND ISNULL(ListenPort,0)>0") OrElse
                         ServiceJobsWanted(connection) OrElse MailboxWanted(connection)
            End Using
        Catch
            ' On failure, the previous answer is reused, or False when there is none. The
            ' timestamp is refreshed either way, so the query is not retried until NeedRecheck has
            ' passed.
            needed = If(_needCache.TryGetValue(database, cached), cached.Value, False)
        End Try
        _needCache(database) = New KeyValuePair(Of Date, Boolean)(DateTime.UtcNow, needed)
        Return needed
    End Function

    ' Whether any settings row enables the service jobs.
    Private Shared Function ServiceJobsWanted(connection As SqlConnection) As Boolean
        ' The table and the column are checked first, so an older schema gives False instead of a
        ' SQL error.
        Using column As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'ServiceJobsEnabled') IS NULL THEN 0 ELSE 1 END", connection)
            If Convert.ToInt32(column.ExecuteScalar()) = 0 Then Return False
        End Using
        Using active As New SqlCommand("SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ServiceJobsEnabled=1", connection)
            Return Convert.ToInt32(active.ExecuteScalar()) > 0
        End Using
    End Function

    ' Whether the main settings row uses the cloud mailbox.
    Private Shared Function MailboxWanted(connection As SqlConnection) As Boolean
        Using column As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'UseCloudMailbox') IS NULL THEN 0 ELSE 1 END", connection)
            ' Returns False when the table or the UseCloudMailbox column is missing. Otherwise
            ' only settings rows whose ProgGroupNo is null or 0 are counted.
            If Convert.ToInt32(column.ExecuteScalar()) = 0 Then Return False
        End Using
        Using active As New SqlCommand("EXEC sys.sp_executesql N'SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseCloudMailbox,0)=1'", connection)
            Return Convert.ToInt32(active.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' The object name is passed as a parameter. The count query runs only when the table exists,
    ''' and a count above zero means True.
    ''' </summary>
    Private Shared Function Exists(connection As SqlConnection, objectName As String, countSql As String) As Boolean
        Using probe As New SqlCommand("SELECT CASE WHEN OBJECT_ID(@name,N'U') IS NULL THEN 0 ELSE 1 END", connection)
            probe.Parameters.AddWithValue("@name", objectName)
            If Convert.ToInt32(probe.ExecuteScalar()) = 0 Then Return False
        End Using
        Using count As New SqlCommand(countSql, connection)
            Return Convert.ToInt32(count.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' Creates the entry on first use. A live child with the same flags is kept. A live child with
    ''' other flags is stopped and restarted in the same call, with no failure counted. A dead child
    ''' has its exit recorded and its failure count raised, and its restart is held back by
    ''' RestartDelay.
    ''' </summary>
    Private Sub EnsureChild(database As String, flags As String)
        Dim entry As ChildEntry = Nothing
        If Not _children.TryGetValue(database, entry) Then
            entry = New ChildEntry()
            _children(database) = entry
        End If

        If entry.Process IsNot Nothing Then
            If entry.Process.IsAlive AndAlso
               String.Equals(entry.Flags, flags, StringComparison.Ordinal) Then
                ' The failure count is reset only by a tick that finds the child up for more than
                ' ten minutes.
                If DateTime.UtcNow - entry.Process.StartedUtc > TimeSpan.FromMinutes(10) Then
                    entry.Failures = 0
                End If
                Return
            End If
            If entry.Process.IsAlive Then
                entry.Process.StopGracefully(TimeSpan.FromSeconds(25))
            Else
                Dim exitCode = entry.Process.ExitCode
                entry.LastExit = "exit " & If(exitCode.HasValue, exitCode.Value.ToString(), "?")
                entry.Process.Dispose()
                entry.Failures += 1
                ' For example, a first exit with code 1 makes Failures 1 and the delay 15 seconds.
                ' This tick then skips the start, and the next tick, about 30 seconds later,
                ' starts the child again.
                entry.NextStartUtc = DateTime.UtcNow + RestartDelay(exitCode, entry.Failures)
                VelratoServicePaths.WriteLog("service", "CHILD_EXITED " & database & " " & entry.LastExit &
                    " retry=" & entry.NextStartUtc.ToLocalTime().ToString("HH:mm:ss"))
            End If
            entry.Process = Nothing
        End If

        ' NextStartUtc starts at MinValue, so a new entry starts at once.
        If DateTime.UtcNow < entry.NextStartUtc Then Return
        Try
            entry.Process = VelratoServiceChildProcess.Start(ChildExecutable, database, flags, _installRoot)
            entry.Flags = flags
            VelratoServicePaths.WriteLog("service", "CHILD_STARTED " & database &
                " pid=" & entry.Process.ProcessId & " " & flags)
        Catch ex As Exception
            ' A failed start counts as a failure and is delayed with no exit code, which uses the
            ' exponential rule.
            entry.Failures += 1
            entry.NextStartUtc = DateTime.UtcNow + RestartDelay(Nothing, entry.Failures)
            entry.LastExit = "start_failed " & Describe(ex)
            VelratoServicePaths.WriteLog("service", "CHILD_START_FAILED " & database & " " & Describe(ex))
        End Try
    End Sub

    ' Exit codes 3 and 4 always get the long hold; any other abnormal
    ' exit backs off exponentially to a 15-minute cap
    Friend Shared Function RestartDelay(exitCode As Integer?, failures As Integer) As TimeSpan
        If exitCode.HasValue AndAlso (exitCode.Value = 3 OrElse exitCode.Value = 4) Then
            Return TimeSpan.FromMinutes(15)
        End If
        If exitCode.HasValue AndAlso exitCode.Value = 0 Then
            ' A clean exit is brought back quickly.
            Return TimeSpan.FromSeconds(15)
        End If
        ' Failures 1, 2, 3, 4, 5 give 15, 30, 60, 120 and 240 seconds. Six or more failures give
        ' 480 seconds, because the exponent is capped at five.
        Return TimeSpan.FromSeconds(Math.Min(900, 15 * Math.Pow(2, Math.Min(failures, 6) - 1)))
    End Function

    ''' <summary>
    ''' Does nothing when there is no entry or no process. The entry is kept so its back-off state
    ''' remains, and the graceful stop can block for up to 25 seconds.
    ''' </summary>
    Private Sub StopChild(database As String, reason As String)
        Dim entry As ChildEntry = Nothing
        If Not _children.TryGetValue(database, entry) OrElse entry.Process Is Nothing Then Return
        VelratoServicePaths.WriteLog("service", "CHILD_STOP " & database & " " & reason)
        entry.Process.StopGracefully(TimeSpan.FromSeconds(25))
        entry.Process = Nothing
    End Sub

    Private Sub StopAllChildren(reason As String)
        ' The keys are copied to a list before the children are stopped.
        For Each database In _children.Keys.ToList()
            StopChild(database, reason)
        Next
    End Sub

    ' Backups run on a dedicated task, never the supervisor tick, so a
    ' long backup does not stall claim/start/stop work for other companies
    Private Sub QueueBackupCheck(config As VelratoServiceConnectionConfig, database As String)
        ' A database is checked at most once per BackupRecheck, and only one backup task runs at a
        ' time. When the task is busy, no time is recorded, so the database is tried again on the
        ' next tick.
        Dim last As Date
        If _backupChecked.TryGetValue(database, last) AndAlso
           DateTime.UtcNow - last < BackupRecheck Then Return
        If Not _backupTask.IsCompleted Then Return
        ' The time is recorded before the task starts, so the next check is counted from the
        ' queueing even if the run fails.
        _backupChecked(database) = DateTime.UtcNow
        _backupTask = Task.Run(Sub() RunBackupIfDue(config, database))
    End Sub

    ''' <summary>
    ''' Runs on the backup task. The status object is published for each outcome except when the
    ''' claim belongs to another device or no backup is due; in those two cases it returns silently.
    ''' </summary>
    Private Sub RunBackupIfDue(config As VelratoServiceConnectionConfig, database As String)
        Dim status As VelratoServiceCompanyStatus = Nothing
        If Not _backupStatus.TryGetValue(database, status) Then
            status = New VelratoServiceCompanyStatus With {.Database = database}
            _backupStatus(database) = status
        End If
        Dim cs = config.CompanyConnectionString(database)
        Try
            ' Only the device that holds the main-device claim backs up.
            Dim claim = SilaMainDeviceClaimRepository.Read(cs)
            If Not SilaMainDeviceClaimPolicy.IsOwnedBy(claim, SilaMainDeviceIdentity.Fingerprint) Then Return

            ' Trial or free licenses get no automatic backup.
            If Not SilaMainDeviceClaimPolicy.BackupAllowed(claim.LicenseKind) Then
                ' The message depends on whether the claim carries any license kind at all.
                status.LastBackupState = If(String.IsNullOrEmpty(claim.LicenseKind),
                                            "النسخ التلقائي ينتظر تأكيد الترخيص: افتح الشركة مرة على هذا الجهاز.",
                                            "لا نسخ تلقائي للنسخة التجريبية أو المجانية.")
                Publish(cs, status, Nothing)
                Return
            End If
            Dim schedule = VelratoScheduledBackupRunner.ReadSchedule(cs)
            If schedule.Stopped Then
                status.LastBackupState = "النسخ الاحتياطي التلقائي موقوف من الإعدادات."
                Publish(cs, status, Nothing)
                Return
            End If
            Dim reason As String = Nothing
            Dim folder = VelratoScheduledBackupRunner.ResolveFolder(
                config.MasterConnectionString(), config.BackupFolder(_installRoot), reason)
            ' An empty folder means no usable location was found, and the reason given by
            ' ResolveFolder becomes the status.
            If folder.Length = 0 Then
                status.LastBackupState = reason
                Publish(cs, status, Nothing)
                Return
            End If

            Dim now = Date.Now
            ' The next due time comes from the schedule, the existing backup files in the folder
            ' and the local time. No value means nothing is due and nothing is published.
            Dim due = VelratoBackupPolicy.NextDue(schedule, VelratoScheduledBackupRunner.ListFiles(folder, database), now)
            If Not due.HasValue Then Return
            VelratoServicePaths.WriteLog("backup", "START " & database & " " & due.Value.ToString())
            Dim result = VelratoScheduledBackupRunner.Run(
                config.MasterConnectionString(), database, folder, schedule, due.Value, now,
                config.RegistryConnectionString())
            VelratoServicePaths.WriteLog("backup", (If(result.Succeeded, "OK ", "FAILED ")) &
                database & " " & result.State & " deleted=" & result.Deleted & " " & result.SecondCopyState)
            status.LastBackupState = result.State
            ' The last backup time and file change only on success, so a failed run keeps the
            ' previous successful backup in the status.
            If result.Succeeded Then
                status.LastBackupUtc = DateTime.UtcNow
                status.LastBackupFile = result.FilePath
            End If
            ' An empty second-copy state from this run keeps the earlier one.
            If result.SecondCopyState.Length > 0 Then status.SecondCopyState = result.SecondCopyState
            Publish(cs, status, If(result.Succeeded, DateTime.UtcNow, CType(Nothing, Date?)))
        Catch ex As Exception
            status.LastBackupState = "تعذر فحص النسخ: " & Describe(ex)
            VelratoServicePaths.WriteLog("backup", "CHECK_FAILED " & database & " " & Describe(ex))
            Publish(cs, status, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the company's backup status file under the status folder, then records the result in
    ''' the claim table, with a success time only for a successful run. Errors from the recording
    ''' are ignored.
    ''' </summary>
    Private Shared Sub Publish(cs As String, status As VelratoServiceCompanyStatus, successUtc As Date?)
        status.UpdatedUtc = DateTime.UtcNow
        VelratoServicePaths.WriteJson(System.IO.Path.Combine(
            VelratoServicePaths.StatusFolder, "backup-" & VelratoServicePaths.CompanyKey(status.Database) & ".json"), status)
        Try
            Dim detail = status.LastBackupState &
                If(String.IsNullOrEmpty(status.SecondCopyState), String.Empty, " — " & status.SecondCopyState)
            SilaMainDeviceClaimRepository.RecordBackup(cs, SilaMainDeviceIdentity.Fingerprint, successUtc, detail)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Holds a database's child process, the flags it was started with, its failure count, its
    ''' earliest next start time and its last exit text.
    ''' </summary>
    Private NotInheritable Class ChildEntry
        Public Process As VelratoServiceChildProcess
        Public Flags As String = String.Empty
        Public Failures As Integer
        Public NextStartUtc As DateTime = Date.MinValue
        Public LastExit As String = String.Empty
    End Class

    Private Shared Function FirstStackLine(ex As Exception) As String
        Try
            Dim stack = ex.StackTrace
            If String.IsNullOrEmpty(stack) Then Return String.Empty
            Dim firstLine = stack.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)(0).Trim()
            Dim at = firstLine.IndexOf(" in ", StringComparison.Ordinal)
            Return " [" & If(at > 0, firstLine.Substring(0, at), firstLine) & "]"
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Gives only the SQL error number for SQL exceptions and the type name for others, so no
    ''' message text reaches the status.
    ''' </summary>
    Private Shared Function Describe(ex As Exception) As String
        Dim sql = TryCast(ex, SqlException)
        If sql IsNot Nothing Then Return "SQL " & sql.Number
        Return ex.GetType().Name
    End Function
End Class
