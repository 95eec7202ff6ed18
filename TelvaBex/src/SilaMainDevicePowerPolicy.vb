Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.RegularExpressions
' Sleep-block policy of the main device: the standby and hibernation
' timers are switched off on both power sources and the lid-close
' action on AC power; the previous setting indices are kept in a
' snapshot file and restored later.
Public NotInheritable Class SilaMainDevicePowerPolicy

    Public Const SleepDisabledLine As String = "وضع السكون: متوقف على الجهاز الرئيسي"
    ''' <summary>
    ''' While this file exists, DisableSleep keeps its contents and RestoreSleep has something to
    ''' restore.
    ''' </summary>
    Public Const SnapshotFileName As String = "power-before.json"

    Private Sub New()
        '   Static access only.
    End Sub

    'Test seams: when set, they replace the powercfg calls that apply a
    'setting (returning the exit code) and that query one (returning
    'the output).
    Friend Shared ApplyRunnerOverride As Func(Of String, Integer)
    Friend Shared QueryRunnerOverride As Func(Of String, String)

    '   The powercfg arguments applied by DisableSleep: standby and
    '   hibernation timers off on AC and DC, the lid-close action off on
    '   AC, then the current scheme is made active again.
    Public Shared Function ApplyArgumentList() As List(Of String)
        ' Timeout 0 means never, and LIDACTION index 0 means do nothing; the lid action on battery
        ' is left as it is. Each timer is set twice, by the /change alias and by its value index.
        ' /setactive comes last so the edited current scheme takes effect.
        Return New List(Of String) From {
            "/change standby-timeout-ac 0",
            "/change standby-timeout-dc 0",
            "/change hibernate-timeout-ac 0",
            "/change hibernate-timeout-dc 0",
            "/setacvalueindex SCHEME_CURRENT SUB_SLEEP STANDBYIDLE 0",
            "/setdcvalueindex SCHEME_CURRENT SUB_SLEEP STANDBYIDLE 0",
            "/setacvalueindex SCHEME_CURRENT SUB_SLEEP HIBERNATEIDLE 0",
            "/setdcvalueindex SCHEME_CURRENT SUB_SLEEP HIBERNATEIDLE 0",
            "/setacvalueindex SCHEME_CURRENT SUB_BUTTONS LIDACTION 0",
            "/setactive SCHEME_CURRENT"}
    End Function

    ''' <summary>
    ''' Reads the hex index after the English label; e.g. "Current AC Power Setting Index:
    ''' 0x00000384" gives 900. Output without that label, as from another display language, is read
    ''' by position: the last two hex values are AC then DC; fewer than two gives Nothing.
    ''' </summary>
    Public Shared Function ParseSettingIndex(queryOutput As String, ac As Boolean) As Integer?
        If String.IsNullOrEmpty(queryOutput) Then Return Nothing
        Dim label As String = If(ac, "Current AC Power Setting Index", "Current DC Power Setting Index")
        Dim match As Match = Regex.Match(queryOutput,
            Regex.Escape(label) & "\s*:\s*0x([0-9a-fA-F]+)")
        If Not match.Success Then
            ' Translated labels: the AC and DC indices are the last two hex values, in that order.
            Dim values As MatchCollection = Regex.Matches(queryOutput,
                ":\s*0x([0-9a-fA-F]+)\s*$", RegexOptions.Multiline)
            If values.Count < 2 Then Return Nothing
            match = values(If(ac, values.Count - 2, values.Count - 1))
        End If
        Try
            ' Digits that Convert.ToInt32 cannot take give Nothing instead of an exception.
            Return Convert.ToInt32(match.Groups(1).Value, 16)
        Catch
            Return Nothing
        End Try
    End Function

    Public Shared Function ReadCurrent() As SilaPowerSnapshot
        Dim snapshot As New SilaPowerSnapshot()
        ' Each query prints both AC and DC indices; the lid query is read for AC only.
        Dim standbyOutput As String = RunQuery("/query SCHEME_CURRENT SUB_SLEEP STANDBYIDLE")
        Dim hibernateOutput As String = RunQuery("/query SCHEME_CURRENT SUB_SLEEP HIBERNATEIDLE")
        Dim lidOutput As String = RunQuery("/query SCHEME_CURRENT SUB_BUTTONS LIDACTION")
        ' A field whose index is not found stays at -1.
        Dim index As Integer? = ParseSettingIndex(standbyOutput, True)
        If index.HasValue Then snapshot.StandbyAc = index.Value
        index = ParseSettingIndex(standbyOutput, False)
        If index.HasValue Then snapshot.StandbyDc = index.Value
        index = ParseSettingIndex(hibernateOutput, True)
        If index.HasValue Then snapshot.HibernateAc = index.Value
        index = ParseSettingIndex(hibernateOutput, False)
        If index.HasValue Then snapshot.HibernateDc = index.Value
        index = ParseSettingIndex(lidOutput, True)
        If index.HasValue Then snapshot.LidAc = index.Value
        Return snapshot
    End Function

    ''' <summary>
    ''' LidAc is not tested, and any timer field left at -1 makes the result False.
    ''' </summary>
    Public Shared Function AlreadyAllZero(snapshot As SilaPowerSnapshot) As Boolean
        Return snapshot IsNot Nothing AndAlso
               snapshot.StandbyAc = 0 AndAlso snapshot.StandbyDc = 0 AndAlso
               snapshot.HibernateAc = 0 AndAlso snapshot.HibernateDc = 0
    End Function

    Private Shared Function SnapshotPath() As String
        Return Path.Combine(VelratoServicePaths.StatusFolder, SnapshotFileName)
    End Function

    ''' <summary>
    ''' Returns an empty string on success or when nothing needed changing; otherwise it returns the
    ''' exception type name.
    ''' </summary>
    Public Shared Function DisableSleep() As String
        Try
            Dim current As SilaPowerSnapshot = ReadCurrent()
            'The first snapshot counts: if the timers are already at 0,
            'nothing is applied, and an existing snapshot is never
            'overwritten.
            If AlreadyAllZero(current) Then Return ""
            Dim snapshotFile As String = SnapshotPath()
            ' A later call would read values already set to 0, so the first file is the only
            ' record of the earlier settings.
            If Not File.Exists(snapshotFile) Then
                VelratoServicePaths.WriteJson(snapshotFile, current)
            End If
            For Each argument As String In ApplyArgumentList()
                ' Every argument runs even after a failure; failures show only in the log, not in
                ' the return value.
                Dim exitCode As Integer = RunApply(argument)
                If exitCode <> 0 Then
                    VelratoServicePaths.WriteLog("service", "POWER_APPLY_FAILED " & argument & " exit=" & exitCode.ToString(CultureInfo.InvariantCulture))
                End If
            Next
            Return ""
        Catch exception As Exception
            VelratoServicePaths.WriteLog("service", "POWER_DISABLE_FAILED " & exception.GetType().Name)
            Return exception.GetType().Name
        End Try
    End Function

    '   Restore arguments from the previous setting indices: only real
    '   values are restored (-1 marks a field the query missed); the
    '   scheme is made active again only when at least one value was
    '   restored, so a missing snapshot gives an empty list.
    Public Shared Function RestoreArgumentList(snapshot As SilaPowerSnapshot) As List(Of String)
        Dim list As New List(Of String)()
        If snapshot Is Nothing Then Return list
        If snapshot.StandbyAc >= 0 Then
            list.Add("/setacvalueindex SCHEME_CURRENT SUB_SLEEP STANDBYIDLE " & snapshot.StandbyAc.ToString(CultureInfo.InvariantCulture))
        End If
        If snapshot.StandbyDc >= 0 Then
            list.Add("/setdcvalueindex SCHEME_CURRENT SUB_SLEEP STANDBYIDLE " & snapshot.StandbyDc.ToString(CultureInfo.InvariantCulture))
        End If
        If snapshot.HibernateAc >= 0 Then
            list.Add("/setacvalueindex SCHEME_CURRENT SUB_SLEEP HIBERNATEIDLE " & snapshot.HibernateAc.ToString(CultureInfo.InvariantCulture))
        End If
        If snapshot.HibernateDc >= 0 Then
            list.Add("/setdcvalueindex SCHEME_CURRENT SUB_SLEEP HIBERNATEIDLE " & snapshot.HibernateDc.ToString(CultureInfo.InvariantCulture))
        End If
        If snapshot.LidAc >= 0 Then
            list.Add("/setacvalueindex SCHEME_CURRENT SUB_BUTTONS LIDACTION " & snapshot.LidAc.ToString(CultureInfo.InvariantCulture))
        End If
        If list.Count > 0 Then
            list.Add("/setactive SCHEME_CURRENT")
        End If
        Return list
    End Function

    '   Restores the previous setting indices kept in power-before.json
    '   and deletes the snapshot; without a snapshot nothing happens, and
    '   an unreadable snapshot is deleted without restoring anything.
    Public Shared Function RestoreSleep() As String
        Try
            Dim snapshotFile As String = SnapshotPath()
            ' Without a snapshot, no earlier settings were recorded.
            If Not File.Exists(snapshotFile) Then Return ""
            Dim snapshot As SilaPowerSnapshot = VelratoServicePaths.ReadJson(Of SilaPowerSnapshot)(snapshotFile)
            If snapshot Is Nothing Then
                Try
                    File.Delete(snapshotFile)
                Catch
                End Try
                Return ""
            End If
            For Each argument As String In RestoreArgumentList(snapshot)
                Dim exitCode As Integer = RunApply(argument)
                If exitCode <> 0 Then
                    VelratoServicePaths.WriteLog("service", "POWER_RESTORE_FAILED " & argument & " exit=" & exitCode.ToString(CultureInfo.InvariantCulture))
                End If
            Next
            Try
                ' Deleted even when some restore calls failed, so the next DisableSleep records
                ' the settings as they are then.
                File.Delete(snapshotFile)
            Catch
            End Try
            Return ""
        Catch exception As Exception
            VelratoServicePaths.WriteLog("service", "POWER_RESTORE_FAILED " & exception.GetType().Name)
            Return exception.GetType().Name
        End Try
    End Function

    '   True when the standby and hibernation timers are all at 0 here.
    Public Shared Function IsDisabledHere() As Boolean
        ' Each call runs three powercfg queries.
        Return AlreadyAllZero(ReadCurrent())
    End Function

    Private Shared Function RunApply(argument As String) As Integer
        If ApplyRunnerOverride IsNot Nothing Then Return ApplyRunnerOverride(argument)
        Return RunPowercfg(argument).ExitCode
    End Function

    Private Shared Function RunQuery(argument As String) As String
        If QueryRunnerOverride IsNot Nothing Then Return QueryRunnerOverride(argument)
        Return RunPowercfg(argument).Output
    End Function

    '   Runs powercfg.exe from the system folder with redirected
    '   standard output and a deadline of twenty seconds.
    Private Shared Function RunPowercfg(argument As String) As PowercfgResult
        Try
            Dim executablePath As String = Path.Combine(Environment.SystemDirectory, "powercfg.exe")
            Dim startInfo As New ProcessStartInfo(executablePath, argument)
            startInfo.UseShellExecute = False
            startInfo.CreateNoWindow = True
            startInfo.RedirectStandardOutput = True
            startInfo.StandardOutputEncoding = Encoding.UTF8
            Using powercfg As Process = Process.Start(startInfo)
                ' Output is read to the end before waiting, so a full output pipe cannot stall
                ' powercfg. The twenty-second wait begins only after powercfg closes its output.
                Dim output As String = powercfg.StandardOutput.ReadToEnd()
                If Not powercfg.WaitForExit(20000) Then
                    Try
                        powercfg.Kill()
                    Catch
                    End Try
                    ' -1 with empty output, as for a start failure below: an apply counts it as
                    ' failed, and a query yields no index.
                    Return New PowercfgResult(-1, "")
                End If
                Return New PowercfgResult(powercfg.ExitCode, output)
            End Using
        Catch
            Return New PowercfgResult(-1, "")
        End Try
    End Function

    ''' <summary>
    ''' Output is never Nothing; a failed run gives exit code -1 and empty output.
    ''' </summary>
    Private NotInheritable Class PowercfgResult
        Public ReadOnly ExitCode As Integer
        Public ReadOnly Output As String

        Public Sub New(exitCode As Integer, output As String)
            Me.ExitCode = exitCode
            Me.Output = If(output, String.Empty)
        End Sub
    End Class

End Class

'   Contents of power-before.json: the setting indices before sleep was
'   switched off; -1 marks a value the query did not return, which is
'   not restored.
<DataContract>
Public NotInheritable Class SilaPowerSnapshot
    <DataMember> Public Property StandbyAc As Integer = -1
    <DataMember> Public Property StandbyDc As Integer = -1
    <DataMember> Public Property HibernateAc As Integer = -1
    <DataMember> Public Property HibernateDc As Integer = -1
    <DataMember> Public Property LidAc As Integer = -1
    ''' <summary>
    ''' Time the snapshot object is built, which in DisableSleep is when ReadCurrent ran.
    ''' </summary>
    <DataMember> Public Property SavedUtc As DateTime = DateTime.UtcNow
End Class
