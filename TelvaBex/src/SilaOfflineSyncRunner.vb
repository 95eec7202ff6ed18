' Runs one offline sync pass for a local store against SQL Server. It reads the per-pc server
' settings, then runs steps depending on the mode and the local item states: deposit, process,
' read results, user snapshot, mirror flush, policy file and user preparation. A shared
' interlocked flag lets only one pass run at a time, and each outcome ends up as a result string
' on the returned status object. After the pass, the status is completed from local store state,
' saved as a protected JSON status file and handed to the reference manager. ReadStatusFile and
' Describe later report from that file without contacting the server.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' The Desktop Offline server round: waiting deposits out, available results in,
''' the user snapshot down, and the status file. One pass. A SQL transport
''' failure ends the pass with a status and never faults the host.
''' </summary>
Public NotInheritable Class SilaOfflineSyncRunner

    ''' <summary>
    ''' The name is relative to the store. WriteProtected and ReadProtected both use this constant,
    ''' so writer and reader always agree on it.
    ''' </summary>
    Private Const StatusFileName As String = "login/sync-status.vrf"
    ''' <summary>
    ''' Command timeout in seconds, applied only to the settings query.
    ''' </summary>
    Private Const SettingsTimeoutSeconds As Integer = 30
    ''' <summary>
    ''' Upper limit in seconds that Bounded puts on the connection-open timeout of every connection
    ''' string used here.
    ''' </summary>
    Private Const ConnectSeconds As Integer = 10

    ''' <summary>
    ''' 0 while idle and 1 while a pass runs. RunCycle changes it only through Interlocked, and
    ''' readers use VolatileRead so they see the current value from any thread.
    ''' </summary>
    Private Shared _running As Integer

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property IsRunning As Boolean
        Get
            Return Thread.VolatileRead(_running) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Caps Connect Timeout at ConnectSeconds: a value of 30 becomes 10 and 5 stays 5. A value of
    ''' 0, which SqlClient treats as waiting indefinitely, also becomes 10.
    ''' </summary>
    Private Shared Function Bounded(connectionString As String) As String
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        If builder.ConnectTimeout > ConnectSeconds OrElse builder.ConnectTimeout = 0 Then
            builder.ConnectTimeout = ConnectSeconds
        End If
        Return builder.ConnectionString
    End Function

    ' ===== The server switch, max days and mirror folder, per pc and from the server =====

    Private NotInheritable Class ServerSettings
        Public SwitchOn As Boolean
        Public MaxDays As Integer
        Public MirrorFolder As String = String.Empty
        ''' <summary>
        ''' When the policy file is written, only the value 1 counts as true.
        ''' </summary>
        Public OnLoss As Integer
        Public Stopped As Boolean
        ''' <summary>
        ''' Set only when a non-released device row matches the key.
        ''' </summary>
        Public Known As Boolean
    End Class

    ''' <summary>
    ''' Each column is probed with COL_LENGTH and read through dynamic sp_executesql, so the batch
    ''' still runs on databases that lack some of these columns; a missing column just leaves its
    ''' variable at the default. Program values come from the first row by IDNumber whose
    ''' ProgGroupNo is 0 or null. The final SELECT always returns exactly one row.
    ''' </summary>
    Private Shared ReadOnly SettingsSql As String =
        "DECLARE @on bit=0,@days int=0,@mirror nvarchar(400)=NULL,@loss tinyint=0,@stopped bit=0,@known bit=0;" &
        "IF COL_LENGTH(N'dbo.TblProgSetting',N'UseDesktopOffline') IS NOT NULL " &
        "EXEC sys.sp_executesql N'SELECT TOP(1) @on=CASE WHEN ISNULL(UseDesktopOffline,0)=1 THEN 1 ELSE 0 END FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@on bit OUTPUT',@on=@on OUTPUT;" &
        "IF COL_LENGTH(N'dbo.TblProgSetting',N'DesktopOfflineMaxDays') IS NOT NULL " &
        "EXEC sys.sp_executesql N'SELECT TOP(1) @days=ISNULL(DesktopOfflineMaxDays,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@days int OUTPUT',@days=@days OUTPUT;" &
        "IF COL_LENGTH(N'dbo.TblProgSetting',N'DesktopOfflineMirrorPath') IS NOT NULL " &
        "EXEC sys.sp_executesql N'SELECT TOP(1) @mirror=DesktopOfflineMirrorPath FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@mirror nvarchar(400) OUTPUT',@mirror=@mirror OUTPUT;" &
        "IF COL_LENGTH(N'dbo.TblProgSetting',N'DesktopOfflineOnLoss') IS NOT NULL " &
        "EXEC sys.sp_executesql N'SELECT TOP(1) @loss=ISNULL(DesktopOfflineOnLoss,0) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@loss tinyint OUTPUT',@loss=@loss OUTPUT;" &
        "IF OBJECT_ID(N'sila_web.PosDevice',N'U') IS NOT NULL AND COL_LENGTH(N'sila_web.PosDevice',N'Stopped') IS NOT NULL " &
        "EXEC sys.sp_executesql N'SELECT @stopped=ISNULL(Stopped,0),@known=1 FROM sila_web.PosDevice WHERE DeviceKey=@k AND ISNULL(Released,0)=0',N'@k uniqueidentifier,@stopped bit OUTPUT,@known bit OUTPUT',@k=@k,@stopped=@stopped OUTPUT,@known=@known OUTPUT;" &
        "SELECT @on,@days,@mirror,@loss,@stopped,@known;"

    Private Shared Function ReadSettings(connectionString As String, deviceKey As Guid) As ServerSettings
        Dim result As New ServerSettings()
        Using cn As New SqlConnection(Bounded(connectionString))
            cn.Open()
            Using cmd As New SqlCommand(SettingsSql, cn)
                cmd.CommandTimeout = SettingsTimeoutSeconds
                cmd.Parameters.Add("@k", SqlDbType.UniqueIdentifier).Value = deviceKey
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        result.SwitchOn = Not reader.IsDBNull(0) AndAlso reader.GetBoolean(0)
                        ' A negative day count is clamped to 0.
                        result.MaxDays = If(reader.IsDBNull(1), 0, Math.Max(0, reader.GetInt32(1)))
                        result.MirrorFolder = If(reader.IsDBNull(2), String.Empty, reader.GetString(2).Trim())
                        ' The loss column is tinyint and arrives as a Byte, so it goes through
                        ' Convert rather than GetInt32.
                        result.OnLoss = If(reader.IsDBNull(3), 0, Convert.ToInt32(reader.GetValue(3), Globalization.CultureInfo.InvariantCulture))
                        result.Stopped = Not reader.IsDBNull(4) AndAlso reader.GetBoolean(4)
                        result.Known = Not reader.IsDBNull(5) AndAlso reader.GetBoolean(5)
                    End If
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' A ConnectionFor callback, when set, chooses the connection string per step name ("settings",
    ''' "deposit", "read", ...). The result is always passed through Bounded.
    ''' </summary>
    Private Shared Function ConnectionOf(options As VelratoOfflineRunnerOptions, stepName As String) As String
        Dim connectionString As String = options.ConnectionString
        If options.ConnectionFor IsNot Nothing Then
            connectionString = options.ConnectionFor(stepName)
        End If
        Return Bounded(connectionString)
    End Function

    ''' <summary>
    ''' RunCycle reports exceptions of these types as "transport" and every other non-OOM exception
    ''' as "error".
    ''' </summary>
    Private Shared Function IsTransport(ex As Exception) As Boolean
        Return TypeOf ex Is SqlException OrElse
               TypeOf ex Is InvalidOperationException OrElse
               TypeOf ex Is IOException OrElse
               TypeOf ex Is TimeoutException
    End Function

    ''' <summary>
    ''' One full silent pass. "not_provisioned" and "busy" return at once;
    ''' otherwise the steps run in order, and every pass ends with the status
    ''' file and the reference step.
    ''' </summary>
    Public Shared Function RunCycle(store As VelratoOfflineStore, options As VelratoOfflineRunnerOptions, token As CancellationToken) As VelratoOfflineRunnerStatus
        Dim status As New VelratoOfflineRunnerStatus()
        ' These checks run before the busy flag is taken, so an unprovisioned call never blocks a
        ' real pass. These early returns also skip the status file and the reference step.
        If store Is Nothing OrElse Not store.IsProvisioned OrElse options Is Nothing OrElse String.IsNullOrWhiteSpace(options.ConnectionString) Then
            status.Result = "not_provisioned"
            Return status
        End If
        ' Atomically switches the flag from 0 to 1. If another pass already holds it, this returns
        ' "busy" at once without waiting.
        If Interlocked.CompareExchange(_running, 1, 0) <> 0 Then
            status.Result = "busy"
            Return status
        End If
        Try
            RunCore(store, options, token, status)
        Catch ex As OperationCanceledException
            status.Result = "cancelled"
        Catch ex As Exception When IsTransport(ex)
            status.Result = "transport"
            status.Message = ex.GetType().Name
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            status.Result = "error"
            status.Message = ex.GetType().Name
        Finally
            ' The flag is released before the status file and reference step run, so a new pass
            ' can start while those are still working.
            Interlocked.Exchange(_running, 0)
        End Try
        ' Marks when the core pass ended, whatever its result.
        status.LastRunUtc = DateTime.UtcNow
        ' A failure while filling or writing the status is ignored so that the reference step
        ' still runs.
        Try
            FillFromStore(store, status)
            WriteStatusFile(store, status, options.UserNo)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        Try
            ' The reference step gets a factory rather than a string, so the "reference"
            ' connection string is built only if the step asks for it.
            SilaReferenceManager.AfterCycle(store.Folder, status, options.Mode,
                                            Function() ConnectionOf(options, "reference"),
                                            options.Trace, token, store.Device.DeviceKey)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        Return status
    End Function

    ''' <summary>
    ''' Cancellation is checked at the start of every step. Each step name is then recorded in order
    ''' and traced, so Steps shows how far a pass got.
    ''' </summary>
    Private Shared Sub BeginStep(status As VelratoOfflineRunnerStatus, options As VelratoOfflineRunnerOptions, token As CancellationToken, stepName As String)
        token.ThrowIfCancellationRequested()
        status.Steps.Add(stepName)
        If options.Trace IsNot Nothing Then
            options.Trace.Invoke(stepName)
        End If
    End Sub

    Private Shared Sub RunCore(store As VelratoOfflineStore, options As VelratoOfflineRunnerOptions, token As CancellationToken, status As VelratoOfflineRunnerStatus)
        ' A malformed key throws FormatException, which is not a transport type and so RunCycle
        ' reports it as "error".
        Dim deviceKey As Guid = Guid.Parse(store.Device.DeviceKey)
        BeginStep(status, options, token, "settings")
        Dim server As ServerSettings = ReadSettings(ConnectionOf(options, "settings"), deviceKey)
        ' This return happens before the Try, so its Finally never runs for a switched-off server.
        If Not server.SwitchOn Then
            status.Result = "off"
            Return
        End If

        ' Records whether the policy step ran, so the Finally writes the policy file exactly once
        ' on early exits and exceptions.
        Dim policyWritten As Boolean = False
        Try
            If Not server.Known Then
                status.Result = "notready"
                Return
            End If
            ' The local stopped flag follows the server value on every pass, so a server-side
            ' restart also clears it locally.
            VelratoOfflineDeviceState.SetStopped(store, server.Stopped)
            If server.Stopped Then
                status.Result = "stopped"
                status.Stopped = True
                Return
            End If

            ' Mode "refresh" skips depositing, and "send" skips the snapshot and user preparation.
            ' Any other mode, including Nothing, does both. Reading results does not depend on the
            ' mode.
            Dim doDeposit As Boolean = Not String.Equals(options.Mode, "refresh", StringComparison.Ordinal)
            Dim doRead As Boolean = Not String.Equals(options.Mode, "send", StringComparison.Ordinal)

            ' Count the actionable states once.
            Dim actionable As List(Of SilaOfflineStateInfo) = store.ListStates()
            Dim pending As Integer = 0
            Dim deposited As Integer = 0
            Dim readable As Integer = 0
            For Each item As SilaOfflineStateInfo In actionable
                Select Case item.State
                    Case "pending"
                        pending += 1
                    Case "deposited"
                        deposited += 1 : readable += 1
                    Case "waiting", "failed"
                        readable += 1
                End Select
            Next

            ' 1) Deposit ("refresh" mode reads without depositing).
            If doDeposit AndAlso pending > 0 Then
                BeginStep(status, options, token, "deposit")
                Dim depositResult As VelratoOfflineDepositResult = VelratoOfflineSync.DepositAll(ConnectionOf(options, "deposit"), store)
                status.Deposited = depositResult.Deposited
                If depositResult.Status <> "ok" Then
                    ' Maps "disabled" to off, "device_invalid" to notready and anything else to
                    ' transport, keeping the raw status in Message. The deposited count is
                    ' recorded before this check.
                    status.Result = If(depositResult.Status = "disabled", "off",
                                       If(depositResult.Status = "device_invalid", "notready", "transport"))
                    status.Message = depositResult.Status
                    Return
                End If
                deposited += depositResult.Deposited
                readable += depositResult.Deposited
            End If

            ' 1b) Process the deposited rows when no worker does.
            If deposited > 0 Then
                BeginStep(status, options, token, "process")
                Dim processResult As VelratoOfflineProcessResult = VelratoOfflineSync.ProcessIfNoWorker(ConnectionOf(options, "process"), store, token)
                status.Processed = processResult.Processed
                ' Only "lease_lost" ends the pass; any other process status lets it continue.
                If processResult.Status = "lease_lost" Then
                    status.Result = "transport"
                    status.Message = processResult.Status
                    Return
                End If
            End If

            ' 2) Read available results.
            If readable > 0 Then
                BeginStep(status, options, token, "read")
                Dim readResult As VelratoOfflineReadResult = VelratoOfflineSync.ReadResults(ConnectionOf(options, "read"), store)
                status.ResultsDone = readResult.Done
                status.ResultsWaiting = readResult.Waiting
                status.ResultsFailed = readResult.Failed
                If readResult.Status <> "ok" Then
                    status.Result = If(readResult.Status = "disabled", "off",
                                       If(readResult.Status = "device_invalid", "notready", "transport"))
                    status.Message = readResult.Status
                    Return
                End If
                ' A stop that arrived on the server is now known locally.
                For Each item As SilaOfflineStateInfo In store.ListStates()
                    If item.State = "failed" AndAlso String.Equals(item.ResultCode, "WEB_DESKTOP_DEVICE_STOPPED", StringComparison.Ordinal) Then
                        VelratoOfflineDeviceState.SetStopped(store, True)
                        status.Stopped = True
                        status.Result = "stopped"
                        Exit For
                    End If
                Next
            End If

            ' 3) User snapshot for a known signed-in user ("send" mode skips it).
            If SilaOfflineActor.IsKnownActor(options.UserNo) AndAlso doRead AndAlso (Not options.PrepareUsers OrElse Not SilaOfflineUsers.IsExcluded(store, options.UserNo)) Then
                BeginStep(status, options, token, "snapshot")
                Try
                    Dim snapshotBuild As VelratoOfflineSnapshot =
                        SilaOfflineSnapshotBuilder.Build(ConnectionOf(options, "snapshot"), options.UserNo, options.BranchId, token, Nothing)
                    snapshotBuild.Save(store)
                    status.SnapshotBuiltUtc = snapshotBuild.BuiltUtc
                Catch ex As SilaOfflineSnapshotException
                    status.Message = ex.Code
                End Try
            End If

            ' 4) Mirror flush and the policy file.
            BeginStep(status, options, token, "mirror")
            ' Assigned even when empty, so clearing the server path also clears it locally.
            ' Flushing happens only when a path is set.
            store.MirrorFolder = server.MirrorFolder
            If server.MirrorFolder.Length > 0 Then
                status.MirrorWritten = store.FlushMirror()
            End If
            BeginStep(status, options, token, "policy")
            VelratoOfflinePolicyFile.Write(store, server.MaxDays, server.OnLoss = 1)
            policyWritten = True
            ' Preparation receives this pass's snapshot time, or DateTime.MinValue when no
            ' snapshot was built.
            If options.PrepareUsers AndAlso doRead Then
                BeginStep(status, options, token, "users")
                Try
                    status.Users = SilaOfflineUsers.Prepare(ConnectionOf(options, "users"), store,
                        New SilaOfflineUserPrepareOptions With {
                            .Budget = options.PrepareBudget,
                            .PcBranchId = options.BranchId,
                            .SignedInUserNo = options.UserNo,
                            .SignedInSnapshotUtc = status.SnapshotBuiltUtc,
                            .IsSaving = options.IsSaving,
                            .Trace = options.UsersTrace
                        }, token)
                    status.UsersResult = status.Users.Result
                Catch ex As OperationCanceledException
                    Throw
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    status.UsersResult = "error:" & ex.GetType().Name
                End Try
            End If
        Finally
            ' SwitchOn is always true here, since the off case returns before the Try. Write
            ' errors are ignored so they cannot replace the exception or result already set.
            If Not policyWritten AndAlso server.SwitchOn Then
                Try
                    VelratoOfflinePolicyFile.Write(store, server.MaxDays, server.OnLoss = 1)
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Recounts items still pending after the pass. It only ever sets Stopped, never clears it. The
    ''' snapshot time falls back to the previous file.
    ''' </summary>
    Private Shared Sub FillFromStore(store As VelratoOfflineStore, status As VelratoOfflineRunnerStatus)
        Dim pending As Integer = 0
        For Each item As SilaOfflineStateInfo In store.ListStates()
            If item.State = "pending" Then
                pending += 1
            End If
        Next
        status.Waiting = pending
        If VelratoOfflineDeviceState.IsStopped(store) Then
            status.Stopped = True
        End If
        ' Without a fresh snapshot the timestamp comes from the last status file.
        If status.SnapshotBuiltUtc = DateTime.MinValue Then
            Dim previous As VelratoOfflineRunnerStatus = ReadStatusFile(store)
            If previous IsNot Nothing Then
                status.SnapshotBuiltUtc = previous.SnapshotBuiltUtc
            End If
        End If
    End Sub

    ''' <summary>
    ''' Persists only the run time, result, snapshot time and user; counts and Message are not
    ''' saved, so ReadStatusFile can restore just these. A missing snapshot is written as an empty
    ''' string.
    ''' </summary>
    Private Shared Sub WriteStatusFile(store As VelratoOfflineStore, status As VelratoOfflineRunnerStatus, userNo As Long)
        Dim obj As New JObject()
        obj("v") = New JValue(1L)
        obj("last_run_utc") = New JValue(SilaOfflineLogin.FormatUtc(status.LastRunUtc))
        obj("result") = New JValue(status.Result)
        obj("snapshot_utc") = New JValue(If(status.SnapshotBuiltUtc = DateTime.MinValue, String.Empty, SilaOfflineLogin.FormatUtc(status.SnapshotBuiltUtc)))
        obj("user") = New JValue(userNo)
        store.WriteProtected(StatusFileName, Encoding.UTF8.GetBytes(obj.ToString(Newtonsoft.Json.Formatting.None)))
    End Sub

    ''' <summary>
    ''' No BOM, and it throws on invalid byte sequences; the catch in ReadStatusFile turns that into
    ''' Nothing.
    ''' </summary>
    Private Shared ReadOnly StrictUtf8 As New UTF8Encoding(False, True)

    ''' <summary>The last status file, or Nothing when there is none or it is unreadable.</summary>
    Public Shared Function ReadStatusFile(store As VelratoOfflineStore) As VelratoOfflineRunnerStatus
        If store Is Nothing Then
            Return Nothing
        End If
        Try
            Dim bytes As Byte() = store.ReadProtected(StatusFileName)
            If bytes Is Nothing Then
                Return Nothing
            End If
            Dim obj As JObject = VelratoOfflinePolicyFile.ParseObject(StrictUtf8.GetString(bytes))
            ' A file tagged with any version other than 1 is treated as absent.
            If obj.Value(Of Long)("v") <> 1 Then
                Return Nothing
            End If
            Return New VelratoOfflineRunnerStatus With {
                .Result = obj.Value(Of String)("result"),
                .LastRunUtc = SilaOfflineLogin.ParseUtc(obj.Value(Of String)("last_run_utc")),
                .SnapshotBuiltUtc = SilaOfflineLogin.ParseUtc(obj.Value(Of String)("snapshot_utc"))
            }
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

    ''' <summary>Purely local status for the diagnostics and settings view.</summary>
    Public Shared Function Describe(store As VelratoOfflineStore) As VelratoOfflineRunnerStatus
        Dim status As New VelratoOfflineRunnerStatus()
        If store Is Nothing OrElse Not store.IsProvisioned Then
            status.Result = "not_provisioned"
            Return status
        End If
        Dim previous As VelratoOfflineRunnerStatus = ReadStatusFile(store)
        If previous IsNot Nothing Then
            status.Result = previous.Result
            status.LastRunUtc = previous.LastRunUtc
            status.SnapshotBuiltUtc = previous.SnapshotBuiltUtc
        End If
        FillFromStore(store, status)
        Return status
    End Function

End Class

''' <summary>
''' Options that RunCore passes to SilaOfflineUsers.Prepare. Budget is 20 seconds unless the caller
''' sets it.
''' </summary>
Public NotInheritable Class SilaOfflineUserPrepareOptions
    Public Sub New()
        Budget = TimeSpan.FromSeconds(20)
    End Sub

    Public Property Budget As TimeSpan
    Public Property PcBranchId As Long
    Public Property SignedInUserNo As Long
    Public Property SignedInSnapshotUtc As DateTime
    Public Property IsSaving As Func(Of Boolean)
    Public Property Trace As Action(Of String)
End Class

Public NotInheritable Class SilaOfflineUserMeasure
    Public Property UserNo As Long
    Public Property Seconds As Double
    Public Property Bytes As Long
End Class

''' <summary>
''' Result starts as "ok", and RunCore copies it into status.UsersResult after preparation.
''' </summary>
Public NotInheritable Class SilaOfflineUserPrepareResult
    Public Sub New()
        Result = "ok"
    End Sub

    Public Property Result As String
    Public Property Users As Integer
    Public Property VerifiersCreated As Integer
    Public Property VerifiersReplaced As Integer
    Public Property VerifiersKept As Integer
    Public Property VerifiersEmpty As Integer
    Public Property Removed As Integer
    Public Property SnapshotsRemoved As Integer
    Public Property SnapshotsBuilt As Integer
    Public Property SnapshotsSkipped As Integer
    Public Property SnapshotsFailed As Integer
    Public Property RoundComplete As Boolean
    Public Property AdministratorSnapshot As Boolean
    Public Property Elapsed As TimeSpan
    ''' <summary>
    ''' Read-only and created empty, so callers add measures to this list rather than replacing it.
    ''' </summary>
    Public ReadOnly Property Measures As New List(Of SilaOfflineUserMeasure)
End Class

Public NotInheritable Class SilaOfflineReadiness
    Public Property Known As Boolean
    Public Property Prepared As Integer
    Public Property Total As Integer
End Class
