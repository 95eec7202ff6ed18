' Keeps a single-row lease record in SQL Server that decides which machine, in which host mode,
' holds the main-device role. A caller first wins the row with TryClaim, then keeps it alive by
' calling Heartbeat repeatedly, and acts on the answer: continue, yield to a requester, stop, or
' retry later. Other machines ask for the role with RequestTakeover, and the holder can give it up
' with Release. Every lease time is taken from the database's SYSUTCDATETIME, so all machines
' compare against one clock instead of their own. The TimeSpans from SilaMainDeviceClaimPolicy
' become whole-second SQL parameters.
Imports System.Data.SqlClient
' SQL access to dbo.TblMainDeviceClaim (the single row with Id = 1).
' Every statement tolerates the table's absence: Read then reports
' TableReady = False, TryClaim declines, Heartbeat answers Unavailable
' and the writers change nothing. Database errors in Heartbeat answer
' Unavailable, never Lost.
Public NotInheritable Class SilaMainDeviceClaimRepository

    ''' <summary>
    ''' Applies to every command here. A statement that runs longer fails with a SqlException, which
    ''' Heartbeat turns into Unavailable and the other methods pass on to the caller.
    ''' </summary>
    Private Const CommandTimeoutSeconds As Integer = 15

    '   Reads the claim row in full, together with the database's UTC
    '   time; nothing is written back by this statement.
    Private Const ReadSql As String =
        "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NULL " &
        "BEGIN SELECT CAST(0 AS bit) TableReady, SYSUTCDATETIME() DbNow; RETURN; END " &
        "SELECT CAST(1 AS bit) TableReady, SYSUTCDATETIME() DbNow, " &
        "c.MachineName, c.DeviceFingerprint, c.HostMode, c.ServiceVersion, " &
        "c.LicenseKind, c.Generation, c.ClaimedUtc, c.LastHeartbeatUtc, " &
        "c.LeaseUntilUtc, c.WorkersJson, c.LastBackupUtc, c.LastBackupState, " &
        "c.TakeoverRequestedBy, c.TakeoverRequestedUtc " &
        "FROM (SELECT 1 k) x LEFT JOIN dbo.TblMainDeviceClaim c ON c.Id=1"

    Private Sub New()
        '   Static access only.
    End Sub

    ''' <summary>
    ''' Opens its own connection for one read and disposes it once the snapshot is filled, so the
    ''' result holds no live database resources.
    ''' </summary>
    Public Shared Function Read(companyConnectionString As String) As SilaMainDeviceClaimSnapshot
        Using connection As New SqlConnection(companyConnectionString)
            connection.Open()
            Return Read(connection)
        End Using
    End Function

    ''' <summary>
    ''' The caller owns the connection: it must already be open, and it is left open. The statement
    ''' returns at least one row in both branches, so the early return below on no row is only a
    ''' fallback.
    ''' </summary>
    Public Shared Function Read(connection As SqlConnection) As SilaMainDeviceClaimSnapshot
        Using command As New SqlCommand(ReadSql, connection)
            command.CommandTimeout = CommandTimeoutSeconds
            Using reader As SqlDataReader = command.ExecuteReader()
                Dim snapshot As New SilaMainDeviceClaimSnapshot()
                If Not reader.Read() Then Return snapshot
                snapshot.TableReady = reader.GetBoolean(0)
                ' Callers can compare lease and heartbeat stamps against this value, which comes
                ' from the same clock that wrote them.
                snapshot.DatabaseUtcNow = reader.GetDateTime(1)
                ' With the table missing, only TableReady and DatabaseUtcNow are set, and every
                ' other field keeps the snapshot's defaults.
                If Not snapshot.TableReady Then Return snapshot
                ' If the table exists but row 1 does not, the LEFT JOIN yields NULLs. The snapshot
                ' then reads as unclaimed: empty texts, Generation 0 and no stamps.
                snapshot.MachineName = Text(reader, 2)
                snapshot.DeviceFingerprint = Text(reader, 3)
                snapshot.HostMode = Text(reader, 4)
                snapshot.ServiceVersion = Text(reader, 5)
                snapshot.LicenseKind = Text(reader, 6)
                snapshot.Generation = If(reader.IsDBNull(7), 0L, reader.GetInt64(7))
                snapshot.ClaimedUtc = Stamp(reader, 8)
                snapshot.LastHeartbeatUtc = Stamp(reader, 9)
                snapshot.LeaseUntilUtc = Stamp(reader, 10)
                snapshot.WorkersJson = Text(reader, 11)
                snapshot.LastBackupUtc = Stamp(reader, 12)
                snapshot.LastBackupState = Text(reader, 13)
                snapshot.TakeoverRequestedBy = Text(reader, 14)
                snapshot.TakeoverRequestedUtc = Stamp(reader, 15)
                Return snapshot
            End Using
        End Using
    End Function

    '   Claims the role in one statement. The UPDATE changes the row only
    '   when one of its admission conditions holds; the claim succeeds
    '   only when exactly one row was changed.
    Public Shared Function TryClaim(companyConnectionString As String,
                                    fingerprint As String,
                                    machineName As String,
                                    mode As String,
                                    version As String) As Boolean
        Using connection As New SqlConnection(companyConnectionString)
            connection.Open()
            ' Inserting a bare row 1 first means the UPDATE always has a target, and an empty
            ' fingerprint admits the first claimant. Generation rises only when the fingerprint or
            ' mode changes, and ClaimedUtc survives a re-claim by the same holder. The WHERE
            ' clause works in three steps. A desktop claim is refused while any service lease is
            ' still running, even one with the same fingerprint. A foreign takeover request
            ' younger than @reserved blocks every other claimer, the current holder included.
            ' After that, the row must be empty, already held by this caller, without a lease,
            ' expired, or carrying this caller's own request older than @forced.
            Using command As New SqlCommand(
                "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NULL " &
                "BEGIN SELECT 0; RETURN; END " &
                "IF NOT EXISTS (SELECT 1 FROM dbo.TblMainDeviceClaim WHERE Id=1) " &
                "INSERT dbo.TblMainDeviceClaim (Id, SaveDate, SaveTime) " &
                "VALUES (1, CAST(GETDATE() AS date), CAST(GETDATE() AS time(0))); " &
                "DECLARE @now datetime2(0)=SYSUTCDATETIME(); " &
                "UPDATE dbo.TblMainDeviceClaim SET " &
                " Generation=CASE WHEN DeviceFingerprint=@fp AND HostMode=@mode THEN Generation ELSE Generation+1 END," &
                " ClaimedUtc=CASE WHEN DeviceFingerprint=@fp AND HostMode=@mode AND ClaimedUtc IS NOT NULL THEN ClaimedUtc ELSE @now END," &
                " DeviceFingerprint=@fp, MachineName=@machine, HostMode=@mode, ServiceVersion=@version," &
                " LastHeartbeatUtc=@now, LeaseUntilUtc=DATEADD(second,@lease,@now)," &
                " TakeoverRequestedUtc=CASE WHEN TakeoverRequestedBy=@fp THEN NULL ELSE TakeoverRequestedUtc END," &
                " TakeoverRequestedBy=CASE WHEN TakeoverRequestedBy=@fp THEN NULL ELSE TakeoverRequestedBy END," &
                " EditDate=CAST(GETDATE() AS date), EditTime=CAST(GETDATE() AS time(0)) " &
                "WHERE Id=1 " &
                " AND NOT (@mode=N'desktop' AND ISNULL(HostMode,N'')=N'service' AND ISNULL(LeaseUntilUtc,'19000101')>=@now) " &
                " AND NOT (ISNULL(TakeoverRequestedBy,N'')<>N'' AND TakeoverRequestedBy<>@fp AND TakeoverRequestedUtc>DATEADD(second,-@reserved,@now)) " &
                " AND (ISNULL(DeviceFingerprint,N'')=N'' OR DeviceFingerprint=@fp OR LeaseUntilUtc IS NULL OR LeaseUntilUtc<@now " &
                "     OR (TakeoverRequestedBy=@fp AND TakeoverRequestedUtc<=DATEADD(second,-@forced,@now))); " &
                "SELECT @@ROWCOUNT;", connection)
                command.CommandTimeout = CommandTimeoutSeconds
                command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                ' Machine name and version are cut to the parameter sizes, so over-long input is
                ' shortened instead of failing.
                command.Parameters.Add("@machine", SqlDbType.NVarChar, 64).Value = Clip(machineName, 64)
                command.Parameters.Add("@mode", SqlDbType.VarChar, 16).Value = mode
                command.Parameters.Add("@version", SqlDbType.NVarChar, 32).Value = Clip(version, 32)
                ' TotalSeconds goes through CInt, so a fractional policy length is rounded to
                ' whole seconds. For example, 90.4 seconds becomes 90.
                command.Parameters.Add("@lease", SqlDbType.Int).Value = CInt(SilaMainDeviceClaimPolicy.LeaseLength.TotalSeconds)
                ' Worked example: if ForcedTakeoverAfter were 60 seconds and a request was stored
                ' at 10:00:00, the last alternative admits the requester from 10:01:00 on, even
                ' against a live lease.
                command.Parameters.Add("@forced", SqlDbType.Int).Value = CInt(SilaMainDeviceClaimPolicy.ForcedTakeoverAfter.TotalSeconds)
                command.Parameters.Add("@reserved", SqlDbType.Int).Value = CInt(SilaMainDeviceClaimPolicy.TakeoverReservedFor.TotalSeconds)
                ' The scalar is @@ROWCOUNT of the UPDATE, or the 0 from the missing-table branch.
                ' Only a count of exactly 1 counts as a win.
                Return Convert.ToInt32(command.ExecuteScalar()) = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A Nothing workersJson or licenseKind keeps the stored value through ISNULL in the UPDATE. An
    ''' empty licenseKind is also kept, while an empty workersJson overwrites the stored value.
    ''' </summary>
    Public Shared Function Heartbeat(companyConnectionString As String,
                                     fingerprint As String,
                                     mode As String,
                                     Optional workersJson As String = Nothing,
                                     Optional licenseKind As String = Nothing) As SilaMainDeviceHeartbeatResult
        ' Only SqlException and InvalidOperationException become Unavailable, and any other
        ' exception reaches the caller.
        Try
            Using connection As New SqlConnection(companyConnectionString)
                connection.Open()
                '   Contract: 0 = renewed; 2 = a pending takeover request
                '   by another machine, the own lease is expired at once,
                '   the yield path; 1 = the row no longer names this role,
                '   the stop path; -1 = the table is missing, Unavailable.
                '   The first UPDATE renews only the own row without a
                '   foreign takeover request younger than @reserved
                '   seconds; the second UPDATE touches only the own row
                '   as well.
                Using command As New SqlCommand(
                    "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NULL " &
                    "BEGIN SELECT -1; RETURN; END " &
                    "DECLARE @now datetime2(0)=SYSUTCDATETIME(); " &
                    "UPDATE dbo.TblMainDeviceClaim SET" &
                    " LastHeartbeatUtc=@now, LeaseUntilUtc=DATEADD(second,@lease,@now)," &
                    " WorkersJson=ISNULL(@workers,WorkersJson), LicenseKind=ISNULL(@license,LicenseKind) " &
                    "WHERE Id=1 AND DeviceFingerprint=@fp AND HostMode=@mode" &
                    " AND (ISNULL(TakeoverRequestedBy,N'')=N'' OR TakeoverRequestedBy=@fp" &
                    "      OR ISNULL(TakeoverRequestedUtc,'19000101')<DATEADD(second,-@reserved,@now)); " &
                    "IF @@ROWCOUNT=1 BEGIN SELECT 0; RETURN; END " &
                    "UPDATE dbo.TblMainDeviceClaim SET LeaseUntilUtc=DATEADD(second,-1,@now) " &
                    "WHERE Id=1 AND DeviceFingerprint=@fp AND HostMode=@mode" &
                    " AND ISNULL(TakeoverRequestedBy,N'')<>N''; " &
                    "SELECT CASE WHEN @@ROWCOUNT=1 THEN 2 ELSE 1 END;", connection)
                    command.CommandTimeout = CommandTimeoutSeconds
                    command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                    command.Parameters.Add("@mode", SqlDbType.VarChar, 16).Value = mode
                    command.Parameters.Add("@lease", SqlDbType.Int).Value = CInt(SilaMainDeviceClaimPolicy.LeaseLength.TotalSeconds)
                    command.Parameters.Add("@reserved", SqlDbType.Int).Value = CInt(SilaMainDeviceClaimPolicy.TakeoverReservedFor.TotalSeconds)
                    ' A size of -1 declares nvarchar(max), so the workers JSON is sent without a
                    ' length limit.
                    command.Parameters.Add("@workers", SqlDbType.NVarChar, -1).Value =
                        If(workersJson Is Nothing, DirectCast(DBNull.Value, Object), workersJson)
                    command.Parameters.Add("@license", SqlDbType.VarChar, 16).Value =
                        If(String.IsNullOrEmpty(licenseKind), DirectCast(DBNull.Value, Object), Clip(licenseKind, 16))
                    Select Case Convert.ToInt32(command.ExecuteScalar())
                        Case 0
                            Return SilaMainDeviceHeartbeatResult.Renewed
                        ' The second UPDATE matches only when the own row carries a request by
                        ' another machine that is still inside the @reserved window, because
                        ' otherwise the first UPDATE would have renewed. That UPDATE dates the
                        ' lease one second into the past, so the requester's next TryClaim passes
                        ' the expired-lease test at once.
                        Case 2
                            Return SilaMainDeviceHeartbeatResult.Yielded
                        Case -1
                            Return SilaMainDeviceHeartbeatResult.Unavailable
                        ' A scalar of 1 means the row names another fingerprint or mode, so the
                        ' caller has lost the role. Any unexpected value is treated the same way.
                        Case Else
                            Return SilaMainDeviceHeartbeatResult.Lost
                    End Select
                End Using
            End Using
        Catch ex As SqlException
            Return SilaMainDeviceHeartbeatResult.Unavailable
        Catch ex As InvalidOperationException
            Return SilaMainDeviceHeartbeatResult.Unavailable
        End Try
    End Function

    '   Expires the lease of the own role at once; only the row that
    '   still names this fingerprint and mode is touched, so a foreign
    '   claim is never changed.
    Public Shared Sub Release(companyConnectionString As String,
                              fingerprint As String,
                              mode As String)
        ' Dating the lease one second into the past lets the next TryClaim pass the LeaseUntilUtc
        ' < @now test immediately, and no longer blocks a desktop claim. Fingerprint, mode and
        ' Generation stay, so a later re-claim by the same holder in the same mode keeps its
        ' Generation.
        Execute(companyConnectionString,
                "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL " &
                "UPDATE dbo.TblMainDeviceClaim SET LeaseUntilUtc=DATEADD(second,-1,SYSUTCDATETIME()) " &
                "WHERE Id=1 AND DeviceFingerprint=@fp AND HostMode=@mode",
                Sub(command)
                    command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                    command.Parameters.Add("@mode", SqlDbType.VarChar, 16).Value = mode
                End Sub)
    End Sub

    '   Requests a takeover of the claim; refused when the own
    '   fingerprint already holds it (ISNULL covers an empty row), so a
    '   machine never requests a takeover from itself.
    Public Shared Sub RequestTakeover(companyConnectionString As String,
                                      fingerprint As String)
        ' A newer request replaces any earlier one from another machine. Its timestamp starts both
        ' the @reserved window, during which the holder's Heartbeat yields and other claimers are
        ' blocked, and the @forced countdown. Without row 1 nothing is written, because this
        ' statement does not insert.
        Execute(companyConnectionString,
                "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL " &
                "UPDATE dbo.TblMainDeviceClaim SET TakeoverRequestedBy=@fp, TakeoverRequestedUtc=SYSUTCDATETIME() " &
                "WHERE Id=1 AND ISNULL(DeviceFingerprint,N'')<>@fp",
                Sub(command)
                    command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                End Sub)
    End Sub

    '   Records the license kind, only on the row this fingerprint holds.
    Public Shared Sub RecordLicenseKind(companyConnectionString As String,
                                        fingerprint As String,
                                        licenseKind As String)
        ' A Nothing license kind is stored as an empty string, which clears the column, unlike
        ' Heartbeat, which keeps the stored value. The mode is not checked here, only the
        ' fingerprint.
        Execute(companyConnectionString,
                "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL " &
                "UPDATE dbo.TblMainDeviceClaim SET LicenseKind=@license WHERE Id=1 AND DeviceFingerprint=@fp",
                Sub(command)
                    command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                    command.Parameters.Add("@license", SqlDbType.VarChar, 16).Value = Clip(If(licenseKind, String.Empty), 16)
                End Sub)
    End Sub

    '   Records the own backup outcome, only on the row this fingerprint
    '   holds; the last success time is kept when none is given, and the
    '   state text is clipped to the column's 400 characters.
    Public Shared Sub RecordBackup(companyConnectionString As String,
                                   fingerprint As String,
                                   successUtc As DateTime?,
                                   state As String)
        ' The state text is written on every call, so a failed backup can record its state while
        ' the previous success time stays in place.
        Execute(companyConnectionString,
                "IF OBJECT_ID(N'dbo.TblMainDeviceClaim',N'U') IS NOT NULL " &
                "UPDATE dbo.TblMainDeviceClaim SET LastBackupUtc=ISNULL(@at,LastBackupUtc), LastBackupState=@state " &
                "WHERE Id=1 AND DeviceFingerprint=@fp",
                Sub(command)
                    command.Parameters.Add("@fp", SqlDbType.NVarChar, 128).Value = fingerprint
                    command.Parameters.Add("@at", SqlDbType.DateTime2).Value =
                        If(successUtc, DirectCast(DBNull.Value, Object))
                    command.Parameters.Add("@state", SqlDbType.NVarChar, 400).Value = Clip(If(state, String.Empty), 400)
                End Sub)
    End Sub

    ''' <summary>
    ''' Opens a fresh connection for each statement. The bind callback adds the parameters before
    ''' execution. The affected-row count is discarded, so callers cannot tell whether the row
    ''' matched, and database exceptions propagate.
    ''' </summary>
    Private Shared Sub Execute(connectionString As String,
                               sql As String,
                               bind As Action(Of SqlCommand))
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = CommandTimeoutSeconds
                bind(command)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A NULL column becomes an empty string, so callers see NULL and empty text as the same value.
    ''' </summary>
    Private Shared Function Text(reader As SqlDataReader, index As Integer) As String
        Return If(reader.IsDBNull(index), String.Empty, Convert.ToString(reader.GetValue(index)))
    End Function

    ''' <summary>
    ''' The reader returns these values without a DateTime kind, and marking them Utc keeps later
    ''' comparisons and conversions from treating them as local time.
    ''' </summary>
    Private Shared Function Stamp(reader As SqlDataReader, index As Integer) As DateTime?
        If reader.IsDBNull(index) Then Return Nothing
        Return DateTime.SpecifyKind(reader.GetDateTime(index), DateTimeKind.Utc)
    End Function

    ''' <summary>
    ''' A Nothing value gives an empty string, and a longer value is cut to its first length
    ''' characters. For example, Clip("abcdef", 4) gives "abcd".
    ''' </summary>
    Friend Shared Function Clip(value As String, length As Integer) As String
        If value Is Nothing Then Return String.Empty
        Return If(value.Length > length, value.Substring(0, length), value)
    End Function

End Class
