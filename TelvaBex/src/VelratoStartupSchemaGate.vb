' Lets startup skip repeated schema checks and ensure steps while a single SQL stamp of the
' database's schema state stays unchanged. Two registry stores under the current user back it. The
' first is a durable stamp per company, server, product version and build, which expires after 24
' hours and must equal the live stamp. The second is a set of per-name ensure markers, each
' holding the stamp read right after that step ran. Process-local caches of confirmed keys and of
' live stamps avoid repeated SQL round trips. Nothing is remembered while the SchemaGate switch is
' off.
Imports System.Data.SqlClient
Imports Microsoft.Win32
''' <summary>
''' Remembers one read-only schema stamp per company and build so repeated startup schema work
''' can be skipped while the live stamp still matches. VELRATO_STARTUP_FULL_CHECK=1 never consults the gate.
''' </summary>
Public NotInheritable Class VelratoStartupSchemaGate
    Public Const FullCheckVariable As String = "VELRATO_STARTUP_FULL_CHECK"
    ''' <summary>
    ''' Joins six '|'-separated parts into one string. They are: the first VerNumber by IDNumber
    ''' whose ProgGroupNo is 0 or null; the TblSchemaMigration row count, or -1 if that table is
    ''' absent; the highest security MigrationVersion, or -1 if absent and 0 if empty; the
    ''' compatibility level; and the counts of tables and of columns.
    ''' </summary>
    Public Const StampSql As String = "SELECT CONCAT(ISNULL((SELECT TOP(1) CONVERT(nvarchar(50), VerNumber) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber), N''), N'|', CASE WHEN OBJECT_ID(N'dbo.TblSchemaMigration',N'U') IS NULL THEN N'-1' ELSE (SELECT CONVERT(nvarchar(20), COUNT(*)) FROM dbo.TblSchemaMigration) END, N'|', CASE WHEN OBJECT_ID(N'dbo.TblSecurityMigrationState',N'U') IS NULL THEN N'-1' ELSE ISNULL((SELECT CONVERT(nvarchar(20), MAX(MigrationVersion)) FROM dbo.TblSecurityMigrationState), N'0') END, N'|', (SELECT CONVERT(nvarchar(10), compatibility_level) FROM sys.databases WHERE database_id=DB_ID()), N'|', CONVERT(nvarchar(20), (SELECT COUNT(*) FROM sys.tables)), N'|', CONVERT(nvarchar(20), (SELECT COUNT(*) FROM sys.columns)))"
    Private Shared ReadOnly ConfirmedSync As New Object()
    ''' <summary>
    ''' Remember keys already proven against the live stamp in this process. Guarded by
    ''' ConfirmedSync.
    ''' </summary>
    Private Shared ReadOnly ConfirmedKeys As New HashSet(Of String)(StringComparer.Ordinal)
    Private Shared ReadOnly LiveStampSync As New Object()
    ''' <summary>
    ''' Live stamp per remember key, cached until something removes it. Guarded by LiveStampSync.
    ''' </summary>
    Private Shared ReadOnly LiveStamps As New Dictionary(Of String, String)(StringComparer.Ordinal)

    ' Changes on every build; a remembered stamp binds to the exact build that proved it.
    Private Shared ReadOnly BuildIdentity As String = GetType(VelratoStartupSchemaGate).Assembly.ManifestModule.ModuleVersionId.ToString("N")
    Private Const RememberPath As String = "Software\TelvaBex\StartupSchemaGate"
    ''' <summary>
    ''' A durable stamp older than this many hours is discarded and the schema work runs again.
    ''' </summary>
    Private Const RememberHours As Double = 24
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs before any shared member is first used, so these delegates are in place before any gate
    ''' call. The WhatsApp migration's probe and notifier reuse the ensure-marker mechanism under a
    ''' fixed name, and the permission schema's stale notifier is pointed at Forget.
    ''' </summary>
    Shared Sub New()
        SilaWhatsAppMigrationService.SchemaRememberedProbe =
            Function(connectionString As String) IsEnsureRemembered("VelratoWhatsAppMigrationService.EnsureSchema", connectionString)
        SilaWhatsAppMigrationService.SchemaEnsuredNotifier =
            Sub(connectionString As String)
                RememberEnsure("VelratoWhatsAppMigrationService.EnsureSchema", connectionString)
            End Sub
        Try
            ' Route WhatsApp runtime failures into the startup diagnostics.
            VelratoWhatsAppRuntimeComposition.FailureObserver =
                Sub(failure As Exception, diagnosticCode As String)
                    VelratoFailureDiagnostics.Capture(failure, "WhatsApp." & diagnosticCode, "", Nothing)
                End Sub
        Catch
            ' Never let telemetry wiring weaken the schema gate.
        End Try
        ' A schema repair must not be followed by a stale all-clear remembered earlier.
        SilaPermissionV2SchemaService.SchemaStaleNotifier = AddressOf Forget
    End Sub

    ''' <summary>Clears both the process-local and durable stamp.</summary>
    Public Shared Sub ReportStaleSchema(connectionString As String)
        ' Forget leaves ensure markers and cached live stamps in place.
        Forget(connectionString)
    End Sub

    ''' <summary>Process-local confirmation first, then the durable stamp.</summary>
    Public Shared Function IsRemembered(connectionString As String) As Boolean
        ' With the gate off or no connection string, the answer is false without touching the
        ' registry or SQL.
        If Not VelratoStartupPerformanceSwitches.SchemaGate OrElse String.IsNullOrWhiteSpace(connectionString) Then Return False
        Dim key As String = Nothing
        Try
            ' A malformed connection string throws in the builder and counts as not remembered.
            key = BuildRememberKey(connectionString)
        Catch
            Return False
        End Try
        SyncLock ConfirmedSync
            ' An in-process confirmation returns true with no SQL round trip and stays valid until
            ' Forget runs, even past the 24-hour limit.
            If ConfirmedKeys.Contains(key) Then Return True
        End SyncLock
        Return TryGetRemembered(connectionString)
    End Function

    ''' <summary>True when this exact key stored an equal single stamp and the one cheap probe agrees.</summary>
    Public Shared Function TryGetRemembered(connectionString As String) As Boolean
        Return TryGetRemembered(connectionString, connectionString)
    End Function

    ''' <summary>
    ''' Checks the remembered stamp for <paramref name="connectionString"/> against the live stamp
    ''' read through <paramref name="stampConnectionString"/>.
    ''' </summary>
    Public Shared Function TryGetRemembered(connectionString As String, stampConnectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(stampConnectionString) Then stampConnectionString = connectionString
        If Not VelratoStartupPerformanceSwitches.SchemaGate Then Return False
        ' A full check also drops the durable stamp, so the next run after it must prove the
        ' schema again.
        If String.Equals(Environment.GetEnvironmentVariable(FullCheckVariable), "1", StringComparison.Ordinal) Then
            Forget(connectionString)
            Return False
        End If
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Dim remembered = ReadRemembered(connectionString)
        If remembered = "" Then Return False
        ' The stored value is "<ticks>|<stamp>", and the stamp itself contains '|', so only the
        ' first separator splits it. For example, "5000|7|12|3|150|240|3100" gives ticks "5000"
        ' and stamp "7|12|3|150|240|3100". A missing or leading separator marks the value as
        ' malformed.
        Dim separator = remembered.IndexOf("|"c)
        If separator <= 0 Then
            Forget(connectionString)
            Return False
        End If
        Dim stampedTicks = remembered.Substring(0, separator)
        Dim stampedStamp = remembered.Substring(separator + 1)
        Dim ticks As Long
        ' Twenty-four hours is 864,000,000,000 ticks. A stamp written at T is rejected once the
        ' current time minus T reaches that. Unparsable or non-positive ticks are rejected too.
        If Not Long.TryParse(stampedTicks, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, ticks) OrElse ticks <= 0 OrElse DateTime.UtcNow.Ticks - ticks >= TimeSpan.FromHours(RememberHours).Ticks Then
            Forget(connectionString)
            Return False
        End If
        Try
            ' The live stamp is read through stampConnectionString, while registry and cache keys
            ' still come from connectionString.
            Using connection As New SqlClient.SqlConnection(stampConnectionString)
                connection.Open()
                Using cmd As New SqlClient.SqlCommand(StampSql, connection)
                    cmd.CommandTimeout = 30
                    Dim liveStamp = Convert.ToString(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                    If Not String.Equals(liveStamp, stampedStamp, StringComparison.Ordinal) Then
                        Forget(connectionString)
                        Return False
                    End If
                    SyncLock ConfirmedSync
                        ' Recording the confirmation lets IsRemembered answer later calls without
                        ' SQL.
                        ConfirmedKeys.Add(BuildRememberKey(connectionString))
                    End SyncLock
                    Return True
                End Using
            End Using
        Catch
            ' A connection or query failure makes the stamp unprovable, so it is dropped.
            Forget(connectionString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads a fresh stamp and stores it with the current UTC ticks. An empty stamp or any failure
    ''' stores nothing and raises nothing. It does not add a process-local confirmation.
    ''' </summary>
    Public Shared Sub Remember(connectionString As String)
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return
            Dim stamp = ReadStamp(connectionString)
            If stamp = "" Then Return
            Using key = Registry.CurrentUser.CreateSubKey(RememberPath)
                key.SetValue(BuildRememberKey(connectionString), DateTime.UtcNow.Ticks.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & stamp, RegistryValueKind.String)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Removes the process-local confirmation and the durable value. Passing False to DeleteValue
    ''' tolerates a value that is already absent, and any other error is swallowed.
    ''' </summary>
    Public Shared Sub Forget(connectionString As String)
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return
            SyncLock ConfirmedSync
                ConfirmedKeys.Remove(BuildRememberKey(connectionString))
            End SyncLock
            Using key = Registry.CurrentUser.OpenSubKey(RememberPath, True)
                If key IsNot Nothing Then key.DeleteValue(BuildRememberKey(connectionString), False)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>Runs a startup completer only when the stamp is absent/stale/unprovable or the gate is disabled.</summary>
    Public Shared Function EnsureOnce(name As String, connectionString As String, ensure As Action) As Boolean
        ' Returns True only when the action ran. A null action runs nothing and returns False.
        If ensure Is Nothing Then Return False
        If Not VelratoStartupPerformanceSwitches.SchemaGate OrElse String.Equals(Environment.GetEnvironmentVariable(FullCheckVariable), "1", StringComparison.Ordinal) OrElse String.IsNullOrWhiteSpace(connectionString) Then
            ensure.Invoke()
            Return True
        End If

        ' A marker equal to the current live stamp means this step already ran against identical
        ' schema state, so it is skipped.
        If IsEnsureRemembered(name, connectionString) Then Return False
        Dim liveKey As String
        Try
            liveKey = BuildRememberKey(connectionString)
        Catch
            ' When no key can be built, the action still runs but no marker is recorded.
            ensure.Invoke()
            Return True
        End Try
        SyncLock LiveStampSync
            ' Drops the stamp IsEnsureRemembered just cached, because it predates whatever the
            ' action is about to change.
            LiveStamps.Remove(liveKey)
        End SyncLock
        ' If the action throws, the exception propagates and no marker is written, so the step
        ' runs again next time.
        ensure.Invoke()
        ' Stores the stamp read after the action. If the action adds a column, the column-count
        ' part changes, and the marker holds that new stamp.
        RememberEnsure(name, connectionString)
        Return True
    End Function

    Private Shared Function IsEnsureRemembered(name As String, connectionString As String) As Boolean
        If Not VelratoStartupPerformanceSwitches.SchemaGate OrElse String.Equals(Environment.GetEnvironmentVariable(FullCheckVariable), "1", StringComparison.Ordinal) OrElse String.IsNullOrWhiteSpace(connectionString) Then Return False
        Dim liveKey As String
        Try
            liveKey = BuildRememberKey(connectionString)
        Catch
            Return False
        End Try
        Try
            Dim liveStamp As String = ReadLiveStamp(liveKey, connectionString)
            ' An empty live stamp never counts as remembered. A failure in ReadStamp is caught
            ' here and also reads as not remembered.
            Return liveStamp <> "" AndAlso String.Equals(ReadEnsureRemembered(liveKey, name), liveStamp, StringComparison.Ordinal)
        Catch
            Return False
        End Try
    End Function

    Private Shared Sub RememberEnsure(name As String, connectionString As String)
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return
            Dim liveKey = BuildRememberKey(connectionString)
            SyncLock LiveStampSync
                ' Forces a fresh SQL read so the marker reflects the state after the ensure step,
                ' not any stamp cached earlier.
                LiveStamps.Remove(liveKey)
            End SyncLock
            Dim liveStamp As String = ReadLiveStamp(liveKey, connectionString)
            ' An empty stamp writes no marker.
            If liveStamp <> "" Then RememberEnsure(liveKey, name, liveStamp)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Removes only this one named marker. The durable stamp and other markers stay.
    ''' </summary>
    Public Shared Sub ForgetEnsure(name As String, connectionString As String)
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return
            Dim liveKey = BuildRememberKey(connectionString)
            Using key = Registry.CurrentUser.OpenSubKey(RememberPath, True)
                If key IsNot Nothing Then key.DeleteValue(liveKey & "|ensure:" & name, False)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Cache hits skip SQL. Because two separate locks are used, concurrent misses can both query,
    ''' and the last write wins. A ReadStamp exception propagates and caches nothing, while an empty
    ''' stamp is cached like any other.
    ''' </summary>
    Private Shared Function ReadLiveStamp(key As String, connectionString As String) As String
        SyncLock LiveStampSync
            Dim value As String = Nothing
            If LiveStamps.TryGetValue(key, value) Then Return value
        End SyncLock

        Dim stamp As String = ReadStamp(connectionString)
        SyncLock LiveStampSync
            LiveStamps(key) = stamp
        End SyncLock
        Return stamp
    End Function

    Private Shared Function ReadEnsureRemembered(key As String, name As String) As String
        Try
            Using reg = Registry.CurrentUser.OpenSubKey(RememberPath, False)
                If reg Is Nothing Then Return ""
                ' Markers share the durable stamps' subkey, named by the remember key plus
                ' "|ensure:" and the step name.
                Return Convert.ToString(reg.GetValue(key & "|ensure:" & name, ""), Globalization.CultureInfo.InvariantCulture)
            End Using
        Catch
            Return ""
        End Try
    End Function

    Private Shared Sub RememberEnsure(key As String, name As String, stamp As String)
        Try
            Using marker = Registry.CurrentUser.CreateSubKey(RememberPath)
                marker.SetValue(key & "|ensure:" & name, stamp, RegistryValueKind.String)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>Key per company catalog, server, product version and build.</summary>
    Private Shared Function BuildRememberKey(connectionString As String) As String
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        ' DataSource is trimmed and upper-cased, so "srv1 " and "SRV1" share a key. Including the
        ' product version and build identity makes a new build start with no remembered state.
        Return VelratoServicePaths.CompanyKey(builder.InitialCatalog) & "|" & Convert.ToString(builder.DataSource).Trim().ToUpperInvariant() & "|" & Convert.ToString(Application.ProductVersion).Trim() & "|" & BuildIdentity
    End Function

    ''' <summary>Read-only Registry probe for one exact company and build.</summary>
    Private Shared Function ReadRemembered(connectionString As String) As String
        Try
            Using key = Registry.CurrentUser.OpenSubKey(RememberPath, False)
                If key Is Nothing Then Return ""
                ' A missing value defaults to empty text, which callers read as nothing
                ' remembered.
                Return Convert.ToString(key.GetValue(BuildRememberKey(connectionString), ""), Globalization.CultureInfo.InvariantCulture)
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>One scalar SQL probe of persisted schema identity/state, not a full validation.</summary>
    Private Shared Function ReadStamp(connectionString As String) As String
        ' There is no catch here, so connection and query failures propagate; each caller decides
        ' how to handle them.
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlClient.SqlCommand(StampSql, connection)
                command.CommandTimeout = 30
                ' A null or DBNull result converts to empty text, which callers treat as having no
                ' stamp.
                Return Convert.ToString(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function
End Class
