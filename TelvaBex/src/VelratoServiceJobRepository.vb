' Runs a SQL Server job queue built from a job table, a job-kind table, a single worker row with
' Id 1, and switches in TblProgSetting. Producers call Enqueue, which folds a repeat request for
' the same Kind and ScopeKey into the live job. A worker holds the worker row through
' TryTakeWorkerLease and Heartbeat, takes jobs with TryClaimNext, extends each job with Renew and
' ends it with Complete or Fail, passing the LeaseToken it got at claim time. Every public call
' opens its own connection and runs one batch, so nothing is shared between calls. Concurrency
' rests only on the row conditions inside the SQL.
Imports System.Data.SqlClient

''' <summary>
''' طبقة الدخول إلى Velrato service job queue.
''' </summary>
Public NotInheritable Class VelratoServiceJobRepository
    ''' <summary>
    ''' Applied by Cmd to every command, so each batch in this class may run up to 120 seconds
    ''' before the client gives up.
    ''' </summary>
    Private Const CommandTimeoutSeconds As Integer = 120
    ''' <summary>
    ''' Fallback for WaitSeconds. It is also spliced into that method's SQL text as a literal.
    ''' </summary>
    Private Const DefaultWaitSeconds As Integer = 20
    ''' <summary>
    ''' Cuts the current UTC time to whole seconds by counting seconds from a fixed anchor.
    ''' Example: 10:15:30.789 becomes 10:15:30. The result is never later than SYSUTCDATETIME(),
    ''' so a job stamped with it passes the claim filter NotBeforeUtc&lt;=SYSUTCDATETIME() at
    ''' once. Queue times are UTC, while the Edit and Save columns use the server's local
    ''' GETDATE().
    ''' </summary>
    Private Const NowTruncated As String = "DATEADD(second,DATEDIFF(second,'2000-01-01',SYSUTCDATETIME()),'2000-01-01')"

    ''' <summary>
    ''' The class has only shared members, so the private constructor stops instances from being
    ''' created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The returned command is bound to the caller's connection, which must already be open. The
    ''' caller disposes it, as Scalar and Table do with Using.
    ''' </summary>
    Private Shared Function Cmd(ByVal c As SqlConnection, ByVal sql As String, ByVal ParamArray pairs() As Object) As SqlCommand
        Dim cm As New SqlCommand(sql, c) With {.CommandTimeout = CommandTimeoutSeconds}
        For i = 0 To pairs.Length - 1 Step 2
            ' Arguments come as name, value pairs, so an odd count throws. Nothing is sent as
            ' DBNull, and AddWithValue infers the SQL type from the .NET value.
            cm.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
        Next
        Return cm
    End Function

    Private Shared Function Scalar(ByVal c As SqlConnection, ByVal sql As String, ByVal ParamArray pairs() As Object) As Object
        Using cm = Cmd(c, sql, pairs)
            Return cm.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' The connection is already open, so the adapter leaves it open after Fill. A batch that
    ''' RETURNs before its SELECT fills a table with no rows, so the callers' loops do nothing and
    ''' row checks report nothing found.
    ''' </summary>
    Private Shared Function Table(ByVal c As SqlConnection, ByVal sql As String, ByVal ParamArray pairs() As Object) As DataTable
        Using cm = Cmd(c, sql, pairs), da As New SqlDataAdapter(cm)
            Dim dt As New DataTable()
            da.Fill(dt)
            Return dt
        End Using
    End Function

    ''' <summary>
    ''' A bit column arrives as a Boolean, and Convert.ToInt32(True) is 1, so ReadKinds reads
    ''' Enabled through this as well.
    ''' </summary>
    Private Shared Function Bit(ByVal value As Object) As Boolean
        ' Only a value of exactly 1 is True. Where a method passes @@ROWCOUNT through this, it
        ' reports success only when exactly one row changed.
        Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Convert.ToInt32(value) = 1
    End Function

    ''' <summary>
    ''' NULL and a missing value both read as 0. SaveSwitches relies on this to turn a missing row
    ''' count into "nothing saved".
    ''' </summary>
    Private Shared Function Int(ByVal value As Object) As Integer
        Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt32(value))
    End Function

    Private Shared Function LongOf(ByVal value As Object) As Long
        Return If(value Is Nothing OrElse IsDBNull(value), CLng(0), Convert.ToInt64(value))
    End Function

    ''' <summary>
    ''' NULL reads as an empty string, so callers cannot tell NULL from a stored empty text.
    ''' </summary>
    Private Shared Function Txt(ByVal value As Object) As String
        Return If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value))
    End Function

    ''' <summary>
    ''' The nullable readers keep SQL NULL as Nothing, so an unset time or number stays apart from
    ''' zero.
    ''' </summary>
    Private Shared Function Stamp(ByVal value As Object) As DateTime?
        Return If(value Is Nothing OrElse IsDBNull(value), CType(Nothing, DateTime?), CType(Convert.ToDateTime(value), DateTime?))
    End Function

    Private Shared Function NullableInt(ByVal value As Object) As Integer?
        Return If(value Is Nothing OrElse IsDBNull(value), CType(Nothing, Integer?), CType(Convert.ToInt32(value), Integer?))
    End Function

    Private Shared Function NullableLong(ByVal value As Object) As Long?
        Return If(value Is Nothing OrElse IsDBNull(value), CType(Nothing, Long?), CType(Convert.ToInt64(value), Long?))
    End Function

    ''' <summary>
    ''' This is a direct cast with no conversion, so the value must already be a Guid, as a
    ''' uniqueidentifier column gives. Any other type throws, and the caller's Try turns that into
    ''' its neutral result.
    ''' </summary>
    Private Shared Function NullableGuid(ByVal value As Object) As Guid?
        Return If(value Is Nothing OrElse IsDBNull(value), CType(Nothing, Guid?), CType(CType(value, Guid), Guid?))
    End Function

    ''' <summary>
    ''' NULL reads as 0, which is the most urgent priority. In Enqueue an existing job with a NULL
    ''' Priority therefore reads as 0, and it is never raised, since no Byte is below 0.
    ''' </summary>
    Private Shared Function ByteOf(ByVal value As Object) As Byte
        Return If(value Is Nothing OrElse IsDBNull(value), CByte(0), Convert.ToByte(value))
    End Function

    Public Shared Function Ready(ByVal companyConnectionString As String) As Boolean
        ' Public members catch every exception and return a neutral value, such as False, 0,
        ' Nothing or an empty result. The IF OBJECT_ID guards make a database without these
        ' tables read as off or empty instead of failing.
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Gives 1 only when all three queue tables exist. TblProgSetting and individual
                ' columns are not checked here.
                Return Bit(Scalar(c, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblVelratoServiceJobKind',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblVelratoServiceJobWorker',N'U') IS NOT NULL THEN 1 ELSE 0 END"))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function JobsSwitchOn(ByVal companyConnectionString As String) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' ProgGroupNo NULL counts as group 0. The switch is on if any group-0 row has
                ' ServiceJobsEnabled=1, even when other group-0 rows have it off.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'ServiceJobsEnabled') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ServiceJobsEnabled=1) THEN 1 ELSE 0 END"))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function WaitSeconds(ByVal companyConnectionString As String) As Integer
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' The stored value is clamped to 5..120: 3 gives 5, 300 gives 120 and 45 stays 45.
                ' A NULL value passes through the CASE as NULL, as does an empty table, and both
                ' become DefaultWaitSeconds.
                Dim value = Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'ServiceJobWaitSeconds') IS NULL BEGIN SELECT " & DefaultWaitSeconds & "; RETURN; END " &
                    "SELECT TOP(1) CASE WHEN ServiceJobWaitSeconds<5 THEN 5 WHEN ServiceJobWaitSeconds>120 THEN 120 ELSE ServiceJobWaitSeconds END FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0")
                Return If(value Is Nothing OrElse IsDBNull(value), DefaultWaitSeconds, Convert.ToInt32(value))
            End Using
        Catch
            Return DefaultWaitSeconds
        End Try
    End Function

    Public Shared Function DeskSlimmingOn(ByVal companyConnectionString As String) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Same rule as JobsSwitchOn, read from DeskSlimmingEnabled.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'DeskSlimmingEnabled') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND DeskSlimmingEnabled=1) THEN 1 ELSE 0 END"))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function SaveSwitches(ByVal companyConnectionString As String,
                                         ByVal jobsOn As Boolean,
                                         ByVal deskSlimmingOn As Boolean,
                                         ByVal editUser As Long) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' The result is True when one or more rows changed (> 0), unlike Bit's exactly-one
                ' rule, so every group-0 row is written. A missing flag column gives 0 and False.
                ' When any Edit column is missing, only the flags are written and editUser goes
                ' unused. Each UPDATE sits inside an sp_executesql string, so it is compiled only
                ' when its branch runs. The outer parameters are passed through to it by name.
                Return Int(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'ServiceJobsEnabled') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'DeskSlimmingEnabled') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "IF COL_LENGTH(N'dbo.TblProgSetting',N'EditUser') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'EditDate') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'EditTime') IS NULL " &
                    "BEGIN EXEC sp_executesql N'UPDATE dbo.TblProgSetting SET ServiceJobsEnabled=@jobs, DeskSlimmingEnabled=@slim " &
                    "WHERE ISNULL(ProgGroupNo,0)=0; SELECT @@ROWCOUNT;', " &
                    "N'@jobs int, @slim int', @jobs=@jobs, @slim=@slim; RETURN; END " &
                    "EXEC sp_executesql N'UPDATE dbo.TblProgSetting SET ServiceJobsEnabled=@jobs, DeskSlimmingEnabled=@slim, " &
                    "EditUser=@eu, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                    "WHERE ISNULL(ProgGroupNo,0)=0; SELECT @@ROWCOUNT;', " &
                    "N'@jobs int, @slim int, @eu bigint', @jobs=@jobs, @slim=@slim, @eu=@eu;",
                    "@jobs", If(jobsOn, 1, 0), "@slim", If(deskSlimmingOn, 1, 0), "@eu", editUser)) > 0
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function SaveKind(ByVal companyConnectionString As String,
                                     ByVal kind As String,
                                     ByVal enabled As Boolean,
                                     ByVal intervalMinutes As Integer?,
                                     ByVal editUser As Long) As Boolean
        ' A null or empty kind returns False before any connection is opened.
        If String.IsNullOrEmpty(kind) Then Return False
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Passing Nothing for intervalMinutes stores NULL, which MarkKindRun turns
                ' into no next run. A deleted or unknown kind updates nothing and returns
                ' False.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobKind',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJobKind SET Enabled=@en, IntervalMinutes=@iv, EditUser=@eu, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                    "WHERE Kind=@k AND ISNULL(Del,0)=0; SELECT @@ROWCOUNT;",
                    "@en", If(enabled, 1, 0), "@iv", intervalMinutes, "@eu", editUser, "@k", kind))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function WorkerStatusLine(ByVal companyConnectionString As String) As String
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Reads the text that Heartbeat stores, cut to 400 characters. A missing table, a
                ' missing or deleted row and a NULL text all give "".
                Return Txt(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobWorker',N'U') IS NULL BEGIN RETURN; END " &
                    "SELECT TOP(1) StatusLine FROM dbo.TblVelratoServiceJobWorker WHERE Id=1 AND ISNULL(Del,0)=0"))
            End Using
        Catch
            Return ""
        End Try
    End Function

    Public Shared Function ReadKinds(ByVal companyConnectionString As String) As List(Of VelratoServiceJobKindRow)
        Dim result = New List(Of VelratoServiceJobKindRow)()
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                Dim t = Table(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobKind',N'U') IS NULL BEGIN RETURN; END " &
                    "SELECT Kind, Caption, Enabled, IntervalMinutes, AllowedHourFrom, AllowedHourTo, LastRunUtc, LastResult, NextRunUtc " &
                    "FROM dbo.TblVelratoServiceJobKind WHERE ISNULL(Del,0)=0 ORDER BY Kind")
                ' Rows come sorted by Kind. NULL IntervalMinutes and hour bounds stay Nothing, and
                ' LastResult is the text MarkKindRun stored.
                For Each r As DataRow In t.Rows
                    result.Add(New VelratoServiceJobKindRow() With {
                        .Kind = Txt(r("Kind")),
                        .Caption = Txt(r("Caption")),
                        .Enabled = Bit(r("Enabled")),
                        .IntervalMinutes = NullableInt(r("IntervalMinutes")),
                        .AllowedHourFrom = NullableInt(r("AllowedHourFrom")),
                        .AllowedHourTo = NullableInt(r("AllowedHourTo")),
                        .LastRunUtc = Stamp(r("LastRunUtc")),
                        .LastResult = Txt(r("LastResult")),
                        .NextRunUtc = Stamp(r("NextRunUtc"))})
                Next
            End Using
        Catch
        End Try
        ' On a failure part way through the loop, the rows added so far are returned.
        Return result
    End Function

    Public Shared Function KindEnabled(ByVal companyConnectionString As String, ByVal kind As String) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' An unknown, deleted or disabled kind gives False. TryClaimNext uses the same
                ' rule to pick jobs, so jobs of such a kind stay pending and are never claimed.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobKind',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblVelratoServiceJobKind WHERE Kind=@k AND Enabled=1 AND ISNULL(Del,0)=0) THEN 1 ELSE 0 END",
                    "@k", kind))
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the new or existing JobID, or 0 for an empty kind, a missing table or any error.
    ''' An empty payload is stored as NULL, and a null scopeKey becomes an empty string both
    ''' here and in the duplicate lookup.
    ''' </summary>
    Public Shared Function Enqueue(ByVal companyConnectionString As String,
                                    ByVal kind As String,
                                    ByVal scopeKey As String,
                                    ByVal payload As String,
                                    ByVal priority As Byte,
                                    ByVal requestedByUser As Long?,
                                    ByVal requestedByMachine As String) As Long
        ' A null or empty kind returns 0 without touching the database.
        If String.IsNullOrEmpty(kind) Then Return 0
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' The table check runs as its own statement, so the duplicate-key handler below
                ' deals only with the INSERT.
                If Not Bit(Scalar(c, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NOT NULL THEN 1 ELSE 0 END")) Then Return 0
                Try
                    ' The new row goes in as pending. Columns the INSERT does not name, such as
                    ' NotBeforeUtc, Attempts and MaxAttempts, take the table's defaults. A Nothing
                    ' requestedByUser is stored as NULL and also written as SaveUser. The JobID
                    ' comes back through OUTPUT in the same statement.
                    Return LongOf(Scalar(c,
                        "INSERT dbo.TblVelratoServiceJob (Kind, ScopeKey, Priority, PayloadText, State, RequestedByUser, RequestedByMachine, SaveUser, SaveDate, SaveTime) " &
                        "OUTPUT inserted.JobID VALUES (@kind, @scope, @prio, NULLIF(@payload,N''), 'pending', @user, @machine, @user, CONVERT(date,GETDATE()), CONVERT(time(0),GETDATE()))",
                        "@kind", kind, "@scope", If(scopeKey, ""), "@prio", priority, "@payload", payload,
                        "@user", requestedByUser, "@machine", If(requestedByMachine, "")))
                Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627
                    ' Errors 2601 and 2627 are SQL Server's duplicate-key errors for a unique
                    ' index and a unique constraint. The lookup takes the oldest pending or
                    ' running job with the same Kind and ScopeKey, using the same "" for a null
                    ' scopeKey as the INSERT.
                    Dim existing = Table(c,
                        "SELECT TOP(1) JobID, Priority FROM dbo.TblVelratoServiceJob " &
                        "WHERE Kind=@kind AND ScopeKey=@scope AND State IN ('pending','running') AND ISNULL(Del,0)=0 " &
                        "ORDER BY JobID", "@kind", kind, "@scope", If(scopeKey, ""))
                    ' The clashing job can finish between the failed insert and this lookup;
                    ' then 0 is returned and nothing is queued.
                    If existing.Rows.Count = 0 Then Return 0
                    ' Example: the existing job has Priority 5. A request at 2 lowers it to 2,
                    ' while a request at 5 or 7 changes nothing. Either way the caller gets the
                    ' same JobID.
                    Dim jobId = LongOf(existing.Rows(0)("JobID"))
                    ' A smaller number is more urgent, so only a more urgent request changes
                    ' the existing job. The update also resets NotBeforeUtc to now. The WHERE
                    ' clause repeats the pending and Priority checks, so a job that started
                    ' running, or was raised by someone else in the meantime, is left alone.
                    ' In either case the existing id is still returned.
                    If priority < ByteOf(existing.Rows(0)("Priority")) Then
                        ' NowTruncated makes a job scheduled for later claimable at once. @eu is
                        ' requestedByUser and may be NULL. The changed-row count is not read, so a
                        ' lost race still returns jobId.
                        Scalar(c,
                            "UPDATE dbo.TblVelratoServiceJob SET Priority=@prio, NotBeforeUtc=" & NowTruncated & ", EditUser=@eu, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                            "WHERE JobID=@id AND State='pending' AND ISNULL(Del,0)=0 AND Priority>@prio",
                            "@prio", priority, "@eu", requestedByUser, "@id", jobId)
                    End If
                    Return jobId
                End Try
            End Using
        Catch
            ' Any other error, including a failure in the duplicate lookup or the update, ends
            ' here as 0.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Claims at most one job per call. Expired leases are recovered first, in the same batch,
    ''' so a job abandoned by a dead worker can be picked in this very call. UPDLOCK with
    ''' READPAST makes concurrent callers skip rows another claimer has locked instead of
    ''' waiting, so two callers never get the same job. Priority sorts ascending, so 0 is taken
    ''' before 5; ties go to the older NotBeforeUtc, then the lower JobID.
    ''' </summary>
    Public Shared Function TryClaimNext(ByVal companyConnectionString As String,
                                          ByVal owner As String,
                                          ByVal leaseMinutes As Integer) As VelratoServiceJob
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' When the job table is missing, the RETURN inside RecoverExpiredSql ends the
                ' whole batch, claim included, so no rows come back. The EXISTS test skips jobs
                ' whose kind is disabled, deleted or unknown, and leaves them pending. Attempts
                ' rises at every claim, including claims later lost to an expired lease: with
                ' MaxAttempts 3, the third claim sets Attempts to 3. The NEWID() token comes back
                ' to the caller, and Renew, Complete and Fail match on it. A leaseMinutes of 0
                ' gives a lease that runs out at once.
                Dim t = Table(c,
                    RecoverExpiredSql() &
                    "SET TRANSACTION ISOLATION LEVEL READ COMMITTED; " &
                    ";WITH j AS (SELECT TOP(1) * FROM dbo.TblVelratoServiceJob WITH(UPDLOCK,READPAST,ROWLOCK) " &
                    "WHERE State='pending' AND NotBeforeUtc<=SYSUTCDATETIME() AND ISNULL(Del,0)=0 " &
                    "AND EXISTS(SELECT 1 FROM dbo.TblVelratoServiceJobKind k WHERE k.Kind=dbo.TblVelratoServiceJob.Kind AND k.Enabled=1 AND ISNULL(k.Del,0)=0) " &
                    "ORDER BY Priority, NotBeforeUtc, JobID) " &
                    "UPDATE j SET State='running', LeaseToken=NEWID(), LeaseUntilUtc=DATEADD(minute,@m,SYSUTCDATETIME()), " &
                    "LeaseOwner=@owner, Attempts=Attempts+1, StartedUtc=SYSUTCDATETIME(), " &
                    "EditUser=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                    "OUTPUT inserted.JobID, inserted.Kind, inserted.ScopeKey, inserted.Priority, inserted.PayloadText, " &
                    "inserted.RequestedByUser, inserted.LeaseToken, inserted.Attempts, inserted.MaxAttempts",
                    "@owner", If(owner, ""), "@m", leaseMinutes)
                ' No claimable job and any error both give Nothing, so the caller cannot tell them
                ' apart.
                If t.Rows.Count = 0 Then Return Nothing
                Dim r = t.Rows(0)
                ' Only the OUTPUT columns are filled. RequestedUtc, NotBeforeUtc and the other
                ' fields keep their defaults, and State is set locally because the UPDATE has just
                ' written 'running'.
                Return New VelratoServiceJob() With {
                    .JobID = LongOf(r("JobID")),
                    .Kind = Txt(r("Kind")),
                    .ScopeKey = Txt(r("ScopeKey")),
                    .Priority = ByteOf(r("Priority")),
                    .PayloadText = Txt(r("PayloadText")),
                    .State = "running",
                    .RequestedByUser = NullableLong(r("RequestedByUser")),
                    .LeaseToken = NullableGuid(r("LeaseToken")),
                    .Attempts = Int(r("Attempts")),
                    .MaxAttempts = Int(r("MaxAttempts"))}
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function RecoverExpiredSql() As String
        ' The two updates touch disjoint rows. With MaxAttempts 3, an expired job with
        ' Attempts 2 goes back to pending, and one with Attempts 3 becomes failed.
        ' NotBeforeUtc is left as it was, so a requeued job can be claimed again at once.
        Return "IF OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NULL BEGIN RETURN; END " &
               "UPDATE dbo.TblVelratoServiceJob SET State='pending', LeaseToken=NULL, LeaseUntilUtc=NULL, LeaseOwner=NULL, " &
               "ResultText=N'lease expired', EditUser=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
               "WHERE State='running' AND LeaseUntilUtc<SYSUTCDATETIME() AND Attempts<MaxAttempts AND ISNULL(Del,0)=0; " &
               "UPDATE dbo.TblVelratoServiceJob SET State='failed', ResultCode=1, ResultText=N'lease expired', " &
               "FinishedUtc=SYSUTCDATETIME(), LeaseToken=NULL, LeaseUntilUtc=NULL, LeaseOwner=NULL, " &
               "EditUser=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
               "WHERE State='running' AND LeaseUntilUtc<SYSUTCDATETIME() AND Attempts>=MaxAttempts AND ISNULL(Del,0)=0; "
    End Function

    ''' <summary>
    ''' Runs the same recovery on its own. Errors are swallowed, and the number of recovered jobs is
    ''' not reported.
    ''' </summary>
    Public Shared Sub RecoverExpired(ByVal companyConnectionString As String)
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                Scalar(c, RecoverExpiredSql())
            End Using
        Catch
        End Try
    End Sub

    Public Shared Function Renew(ByVal companyConnectionString As String,
                                  ByVal jobId As Long,
                                  ByVal token As Guid,
                                  ByVal leaseMinutes As Integer) As Boolean
        ' The new expiry counts from now, not from the old expiry: renewing with 5 at 10:00 gives
        ' 10:05. The match uses only token and running state, so an expired lease that recovery
        ' has not yet reset can still be extended.
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' False means the lease is gone, either because it expired or because the job
                ' was reclaimed under a new token. A worker getting False no longer owns the
                ' job.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJob SET LeaseUntilUtc=DATEADD(minute,@m,SYSUTCDATETIME()) " &
                    "WHERE JobID=@id AND LeaseToken=@t AND State='running'; SELECT @@ROWCOUNT;",
                    "@id", jobId, "@t", token, "@m", leaseMinutes))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function Complete(ByVal companyConnectionString As String,
                                     ByVal jobId As Long,
                                     ByVal token As Guid,
                                     ByVal resultCode As Integer,
                                     ByVal resultText As String,
                                     ByVal rowsAffected As Integer?,
                                     ByVal durationMs As Integer?) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' resultCode is stored as given, and the text is cut to 1000 characters, with a
                ' null text stored as "". Attempts is left unchanged. If the token no longer
                ' matches, nothing is written and the result of the work is lost, with False as
                ' the only sign.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJob SET State='done', FinishedUtc=SYSUTCDATETIME(), " &
                    "ResultCode=@rc, ResultText=LEFT(@rt,1000), RowsAffected=@ra, DurationMs=@dm, " &
                    "LeaseToken=NULL, LeaseUntilUtc=NULL, LeaseOwner=NULL, " &
                    "EditUser=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                    "WHERE JobID=@id AND LeaseToken=@t AND State='running'; SELECT @@ROWCOUNT;",
                    "@id", jobId, "@t", token, "@rc", resultCode, "@rt", If(resultText, ""),
                    "@ra", rowsAffected, "@dm", durationMs))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function Fail(ByVal companyConnectionString As String,
                                 ByVal jobId As Long,
                                 ByVal token As Guid,
                                 ByVal resultText As String,
                                 ByVal durationMs As Integer?) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' With MaxAttempts 3, a job failing at Attempts 2 goes back to pending with
                ' FinishedUtc kept. At Attempts 3 it becomes failed and FinishedUtc is set. Both
                ' cases set NotBeforeUtc to now, so a retried job can be claimed at once with no
                ' delay. ResultCode is always 1 here, and RowsAffected is not touched.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJob SET State=CASE WHEN Attempts<MaxAttempts THEN 'pending' ELSE 'failed' END, " &
                    "ResultCode=1, ResultText=LEFT(@rt,1000), DurationMs=@dm, " &
                    "FinishedUtc=CASE WHEN Attempts<MaxAttempts THEN FinishedUtc ELSE SYSUTCDATETIME() END, " &
                    "NotBeforeUtc=" & NowTruncated & ", LeaseToken=NULL, LeaseUntilUtc=NULL, LeaseOwner=NULL, " &
                    "EditUser=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                    "WHERE JobID=@id AND LeaseToken=@t AND State='running'; SELECT @@ROWCOUNT;",
                    "@id", jobId, "@t", token, "@rt", If(resultText, ""), "@dm", durationMs))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function Read(ByVal companyConnectionString As String, ByVal jobId As Long) As VelratoServiceJob
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Deleted rows are returned too. A NULL RequestedUtc or NotBeforeUtc becomes
                ' DateTime.MinValue.
                Dim t = Table(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NULL BEGIN RETURN; END " &
                    "SELECT JobID, Kind, ScopeKey, Priority, PayloadText, State, RequestedUtc, NotBeforeUtc, " &
                    "RequestedByUser, RequestedByMachine, LeaseToken, LeaseUntilUtc, LeaseOwner, " &
                    "Attempts, MaxAttempts, StartedUtc, FinishedUtc, ResultCode, ResultText, DurationMs, " &
                    "RowsAffected, SaveDate, Del FROM dbo.TblVelratoServiceJob WHERE JobID=@id", "@id", jobId)
                If t.Rows.Count = 0 Then Return Nothing
                Dim r = t.Rows(0)
                Return New VelratoServiceJob() With {
                    .JobID = LongOf(r("JobID")),
                    .Kind = Txt(r("Kind")),
                    .ScopeKey = Txt(r("ScopeKey")),
                    .Priority = ByteOf(r("Priority")),
                    .PayloadText = Txt(r("PayloadText")),
                    .State = Txt(r("State")),
                    .RequestedUtc = Stamp(r("RequestedUtc")).GetValueOrDefault(),
                    .NotBeforeUtc = Stamp(r("NotBeforeUtc")).GetValueOrDefault(),
                    .RequestedByUser = NullableLong(r("RequestedByUser")),
                    .RequestedByMachine = Txt(r("RequestedByMachine")),
                    .LeaseToken = NullableGuid(r("LeaseToken")),
                    .LeaseUntilUtc = Stamp(r("LeaseUntilUtc")),
                    .LeaseOwner = Txt(r("LeaseOwner")),
                    .Attempts = Int(r("Attempts")),
                    .MaxAttempts = Int(r("MaxAttempts")),
                    .StartedUtc = Stamp(r("StartedUtc")),
                    .FinishedUtc = Stamp(r("FinishedUtc")),
                    .ResultCode = NullableInt(r("ResultCode")),
                    .ResultText = Txt(r("ResultText")),
                    .DurationMs = NullableInt(r("DurationMs")),
                    .RowsAffected = NullableInt(r("RowsAffected")),
                    .SaveDate = Stamp(r("SaveDate")),
                    .Del = Int(r("Del"))}
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    Public Shared Function TryCancelPending(ByVal companyConnectionString As String, ByVal jobId As Long) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Only a pending, undeleted job can be cancelled. A running, done, failed or
                ' already cancelled job returns False and stays as it is.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJob SET State='cancelled', FinishedUtc=SYSUTCDATETIME(), " &
                    "EditUser=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                    "WHERE JobID=@id AND State='pending' AND ISNULL(Del,0)=0; SELECT @@ROWCOUNT;",
                    "@id", jobId))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function QueueDepth(ByVal companyConnectionString As String) As Dictionary(Of String, Integer)
        Dim result = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' The count includes pending jobs whose NotBeforeUtc is still ahead and jobs of
                ' disabled kinds, so it can be larger than what TryClaimNext would take. The count
                ' column has no name, so it is read by position. A kind missing from the
                ' dictionary has no pending jobs, and lookups ignore case.
                Dim t = Table(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJob',N'U') IS NULL BEGIN RETURN; END " &
                    "SELECT Kind, COUNT(*) FROM dbo.TblVelratoServiceJob WHERE State='pending' AND ISNULL(Del,0)=0 GROUP BY Kind")
                For Each r As DataRow In t.Rows
                    result(Txt(r("Kind"))) = Int(r(1))
                Next
            End Using
        Catch
        End Try
        Return result
    End Function

    Public Shared Function TryTakeWorkerLease(ByVal companyConnectionString As String,
                                                ByVal token As Guid,
                                                ByVal owner As String,
                                                ByVal hostMode As String,
                                                ByVal minutes As Integer) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Row Id 1 works as a single-holder lock, and the UPDATE never inserts, so a
                ' missing row always gives False. The lock can be taken when it is free, already
                ' held by the same token, or expired. Example: holder A's UntilUtc is 10:02, so B
                ' fails at 10:01 and succeeds at 10:03. HeartbeatUtc is set too, so IsWorkerAlive
                ' counts a fresh holder as alive.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobWorker',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJobWorker SET Token=@t, UntilUtc=DATEADD(minute,@m,SYSUTCDATETIME()), " &
                    "Owner=@o, HostMode=@h, HeartbeatUtc=SYSUTCDATETIME(), " &
                    "EditUser=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                    "WHERE Id=1 AND ISNULL(Del,0)=0 AND (Token IS NULL OR Token=@t OR UntilUtc IS NULL OR UntilUtc<SYSUTCDATETIME()); " &
                    "SELECT @@ROWCOUNT;",
                    "@t", token, "@o", If(owner, ""), "@h", If(hostMode, ""), "@m", minutes))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub ReleaseWorkerLease(ByVal companyConnectionString As String, ByVal token As Guid)
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' The token match keeps a worker that has already lost the lock from clearing the
                ' new holder's lock. Owner, HostMode and the last heartbeat are left in place.
                Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobWorker',N'U') IS NULL BEGIN RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJobWorker SET Token=NULL, UntilUtc=NULL WHERE Id=1 AND Token=@t",
                    "@t", token)
            End Using
        Catch
        End Try
    End Sub

    Public Shared Function Heartbeat(ByVal companyConnectionString As String,
                                      ByVal token As Guid,
                                      ByVal statusLine As String) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Each beat sets UntilUtc to now plus 2 minutes, whatever minutes
                ' TryTakeWorkerLease was given. If beats stop, others can take the lock 2 minutes
                ' after the last one. False means this token no longer holds row 1.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobWorker',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJobWorker SET HeartbeatUtc=SYSUTCDATETIME(), StatusLine=LEFT(@s,400), " &
                    "UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) " &
                    "WHERE Id=1 AND Token=@t; SELECT @@ROWCOUNT;",
                    "@t", token, "@s", If(statusLine, "")))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Function IsWorkerAlive(ByVal companyConnectionString As String,
                                          Optional ByVal maxAgeSeconds As Integer = 180) As Boolean
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' Only HeartbeatUtc counts here, not the token or UntilUtc. With the default of
                ' 180, a beat at 10:00:00 keeps the worker alive until 10:03:00.
                Return Bit(Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobWorker',N'U') IS NULL BEGIN SELECT 0; RETURN; END " &
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblVelratoServiceJobWorker " &
                    "WHERE Id=1 AND ISNULL(Del,0)=0 AND HeartbeatUtc IS NOT NULL AND HeartbeatUtc>=DATEADD(second,-@age,SYSUTCDATETIME())) " &
                    "THEN 1 ELSE 0 END",
                    "@age", maxAgeSeconds))
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub MarkKindRun(ByVal companyConnectionString As String, ByVal kind As String, ByVal result As String)
        Try
            Using c = New SqlConnection(companyConnectionString)
                c.Open()
                ' NextRunUtc counts from this call: IntervalMinutes 60 at 10:00 gives 11:00, and
                ' NULL gives no next run. The WHERE does not filter on Del, so a deleted kind is
                ' updated too. A null kind becomes DBNull and matches no row.
                Scalar(c,
                    "IF OBJECT_ID(N'dbo.TblVelratoServiceJobKind',N'U') IS NULL BEGIN RETURN; END " &
                    "UPDATE dbo.TblVelratoServiceJobKind SET LastRunUtc=SYSUTCDATETIME(), LastResult=LEFT(@r,400), " &
                    "NextRunUtc=CASE WHEN IntervalMinutes IS NULL THEN NULL ELSE DATEADD(minute,IntervalMinutes,SYSUTCDATETIME()) END, " &
                    "EditUser=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) " &
                    "WHERE Kind=@k",
                    "@r", If(result, ""), "@k", kind)
            End Using
        Catch
        End Try
    End Sub
End Class
