Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.RegularExpressions

''' Keeps the main device awake while the service runs on it, and puts
''' the saved power settings back afterwards.
'''
''' Each step swallows its own errors so that a failed power change
''' never stops the service itself.
Public NotInheritable Class VelratoMainDevicePowerPolicy
    ''' The UI line shown next to the Supervisor once "disable changes
    ''' to sleep mode" was applied.
    Public Const SleepDisabledLine As String = "وضع السكون: متوقف على الجهاز الرئيسي"
    ''' <summary>
    ''' Lives in the status folder. DisableSleep writes it only when it is missing, and RestoreSleep
    ''' deletes it after putting the values back, so the file exists only while original values are
    ''' waiting to be restored.
    ''' </summary>
    Public Const SnapshotFileName As String = "power-before.json"

    Private Sub New()
    End Sub

    ''' Test seam: replaces the powercfg runner. Returns the exit code used by DisableSleep.
    Friend Shared ApplyRunnerOverride As Func(Of String, Integer)
    ''' Test seam: replaces the /query runner. Returns powercfg output used by ReadCurrent.
    Friend Shared QueryRunnerOverride As Func(Of String, String)

    ''' Commands that lock the power scheme to never sleep. Each entry is
    ''' handed directly to powercfg.exe. Idle sleep and hibernate are
    ''' switched off for both power sources, and the lid action is
    ''' switched off on AC power.
    Public Shared Function ApplyArgumentList() As List(Of String)
        ' /setactive SCHEME_CURRENT comes last so the scheme is re-applied after every index
        ' change above it. The lid action is set for AC only, which matches the single lid value
        ' that ReadCurrent and RestoreArgumentList handle.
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

    ''' Reads one "Current ... Power Setting Index" value from ordinary
    ''' powercfg /query output. Nothing when the value cannot be read.
    Public Shared Function ParseSettingIndex(ByVal queryOutput As String, ByVal ac As Boolean) As Integer?
        ' A failed powercfg run yields empty output, so the snapshot field stays at -1.
        If String.IsNullOrEmpty(queryOutput) Then Return Nothing
        Dim label As String = If(ac, "Current AC Power Setting Index", "Current DC Power Setting Index")
        ' The label is escaped so it is matched literally. For example, "Current AC Power Setting
        ' Index: 0x00000708" gives 1800.
        Dim indexMatch As Match = Regex.Match(queryOutput, Regex.Escape(label) & "\s*:\s*0x([0-9a-fA-F]+)")
        If Not indexMatch.Success Then
            ' Translated labels: the AC and DC indices are the last two hex values, in that order.
            Dim values As MatchCollection = Regex.Matches(queryOutput, ":\s*0x([0-9a-fA-F]+)\s*$", RegexOptions.Multiline)
            If values.Count < 2 Then Return Nothing
            indexMatch = values(If(ac, values.Count - 2, values.Count - 1))
        End If
        Try
            ' More than eight hex digits overflows and returns Nothing. Values from 0x80000000 up
            ' come back negative (0xFFFFFFFF gives -1), and the snapshot then treats them like an
            ' unread value.
            Return Convert.ToInt32(indexMatch.Groups(1).Value, 16)
        Catch
            Return Nothing
        End Try
    End Function

    ''' Reads the live power state of the device the running service is on.
    Public Shared Function ReadCurrent() As VelratoPowerSnapshot
        Dim snap As New VelratoPowerSnapshot()
        ' The three queries fail independently. Only the fields taken from a failed query stay at
        ' -1.
        Dim standbyOut As String = RunQuery("/query SCHEME_CURRENT SUB_SLEEP STANDBYIDLE")
        Dim hibernateOut As String = RunQuery("/query SCHEME_CURRENT SUB_SLEEP HIBERNATEIDLE")
        Dim lidOut As String = RunQuery("/query SCHEME_CURRENT SUB_BUTTONS LIDACTION")
        Dim v As Integer?
        v = ParseSettingIndex(standbyOut, True) : If v.HasValue Then snap.StandbyAc = v.Value
        v = ParseSettingIndex(standbyOut, False) : If v.HasValue Then snap.StandbyDc = v.Value
        v = ParseSettingIndex(hibernateOut, True) : If v.HasValue Then snap.HibernateAc = v.Value
        v = ParseSettingIndex(hibernateOut, False) : If v.HasValue Then snap.HibernateDc = v.Value
        v = ParseSettingIndex(lidOut, True) : If v.HasValue Then snap.LidAc = v.Value
        Return snap
    End Function

    ''' True when sleep and hibernate are already off for both power
    ''' sources in the current plan.
    Public Shared Function AlreadyAllZero(ByVal snapshot As VelratoPowerSnapshot) As Boolean
        ' LidAc is not checked, so a plan with sleep and hibernate already at 0 is left alone even
        ' when its lid action is not 0. An unread value (-1) is not 0, so an unreadable plan
        ' counts as not yet disabled. A null snapshot gives False.
        Return snapshot IsNot Nothing _
            AndAlso snapshot.StandbyAc = 0 AndAlso snapshot.StandbyDc = 0 _
            AndAlso snapshot.HibernateAc = 0 AndAlso snapshot.HibernateDc = 0
    End Function

    Private Shared Function SnapshotPath() As String
        Return Path.Combine(VelratoServicePaths.StatusFolder, SnapshotFileName)
    End Function

    ''' Keeps the device from going to sleep or hibernating: saves the
    ''' original values first (never overwrites an existing snapshot) and
    ''' applies the all-zero settings. Errors are swallowed and reported
    ''' so a failed policy never stops the service itself.
    Public Shared Function DisableSleep() As String
        Try
            Dim current As VelratoPowerSnapshot = ReadCurrent()
            ' No snapshot is written here, so a later RestoreSleep finds no file and leaves the
            ' plan as it is.
            If AlreadyAllZero(current) Then Return ""
            Dim snapshotFile As String = SnapshotPath()
            ' A later call can read values this method already zeroed. Keeping the first file
            ' keeps the true originals for restore.
            If Not File.Exists(snapshotFile) Then
                ' WriteJson swallows its own errors, so the commands below still run even when the
                ' snapshot could not be saved.
                VelratoServicePaths.WriteJson(Of VelratoPowerSnapshot)(snapshotFile, current)
            End If
            ' A failing command is logged and the remaining commands still run. The method still
            ' returns an empty string in that case.
            For Each arg As String In ApplyArgumentList()
                Dim result As Integer = RunApply(arg)
                If result <> 0 Then
                    VelratoServicePaths.WriteLog("service", "POWER_APPLY_FAILED " & arg & " exit=" & result.ToString(CultureInfo.InvariantCulture))
                End If
            Next
            Return ""
        Catch ex As Exception
            VelratoServicePaths.WriteLog("service", "POWER_DISABLE_FAILED " & ex.GetType().Name)
            ' The caller receives an empty string unless something threw, and then the exception
            ' type name.
            Return ex.GetType().Name
        End Try
    End Function

    ''' Commands that put back every saved value that could be read.
    Public Shared Function RestoreArgumentList(ByVal snapshot As VelratoPowerSnapshot) As List(Of String)
        Dim args As New List(Of String)()
        ' A null snapshot gives an empty list. /setactive is added only when at least one value is
        ' put back.
        If snapshot Is Nothing Then Return args
        ' Negative values mean the value was never read and are skipped, so that setting keeps
        ' whatever the plan currently holds.
        If snapshot.StandbyAc >= 0 Then args.Add("/setacvalueindex SCHEME_CURRENT SUB_SLEEP STANDBYIDLE " & snapshot.StandbyAc.ToString(CultureInfo.InvariantCulture))
        If snapshot.StandbyDc >= 0 Then args.Add("/setdcvalueindex SCHEME_CURRENT SUB_SLEEP STANDBYIDLE " & snapshot.StandbyDc.ToString(CultureInfo.InvariantCulture))
        If snapshot.HibernateAc >= 0 Then args.Add("/setacvalueindex SCHEME_CURRENT SUB_SLEEP HIBERNATEIDLE " & snapshot.HibernateAc.ToString(CultureInfo.InvariantCulture))
        If snapshot.HibernateDc >= 0 Then args.Add("/setdcvalueindex SCHEME_CURRENT SUB_SLEEP HIBERNATEIDLE " & snapshot.HibernateDc.ToString(CultureInfo.InvariantCulture))
        If snapshot.LidAc >= 0 Then args.Add("/setacvalueindex SCHEME_CURRENT SUB_BUTTONS LIDACTION " & snapshot.LidAc.ToString(CultureInfo.InvariantCulture))
        If args.Count > 0 Then args.Add("/setactive SCHEME_CURRENT")
        Return args
    End Function

    ''' Puts the device back the way it was: applies the saved values
    ''' and removes the snapshot. Errors are swallowed and reported so a
    ''' failed policy never stops the service itself.
    Public Shared Function RestoreSleep() As String
        Try
            Dim snapshotFile As String = SnapshotPath()
            ' Without a snapshot, either DisableSleep changed nothing or a restore already ran, so
            ' there is nothing to put back.
            If Not File.Exists(snapshotFile) Then Return ""
            Dim snapshot As VelratoPowerSnapshot = VelratoServicePaths.ReadJson(Of VelratoPowerSnapshot)(snapshotFile)
            ' An unreadable snapshot is deleted so a later DisableSleep can save a fresh one,
            ' because DisableSleep only writes when no file exists.
            If snapshot Is Nothing Then
                Try : File.Delete(snapshotFile) : Catch : End Try
                Return ""
            End If
            For Each arg As String In RestoreArgumentList(snapshot)
                Dim result As Integer = RunApply(arg)
                If result <> 0 Then
                    VelratoServicePaths.WriteLog("service", "POWER_RESTORE_FAILED " & arg & " exit=" & result.ToString(CultureInfo.InvariantCulture))
                End If
            Next
            ' The snapshot is deleted even when some commands failed; those failures appear only
            ' in the log. The next DisableSleep then saves the values current at that time.
            Try : File.Delete(snapshotFile) : Catch : End Try
            Return ""
        Catch ex As Exception
            VelratoServicePaths.WriteLog("service", "POWER_RESTORE_FAILED " & ex.GetType().Name)
            Return ex.GetType().Name
        End Try
    End Function

    ''' True when sleep and hibernate are already off in the current plan.
    Public Shared Function IsDisabledHere() As Boolean
        Return AlreadyAllZero(ReadCurrent())
    End Function

    Private Shared Function RunApply(ByVal argument As String) As Integer
        If ApplyRunnerOverride IsNot Nothing Then
            Return ApplyRunnerOverride(argument)
        End If
        ' -1 means powercfg could not start or did not exit within the time limit.
        Return RunPowercfg(argument).ExitCode
    End Function

    Private Shared Function RunQuery(ByVal argument As String) As String
        If QueryRunnerOverride IsNot Nothing Then
            Return QueryRunnerOverride(argument)
        End If
        Return RunPowercfg(argument).Output
    End Function

    ''' <summary>
    ''' Any failure is folded into exit code -1 with empty output, so callers never see an exception
    ''' from here.
    ''' </summary>
    Private Shared Function RunPowercfg(ByVal argument As String) As PowercfgResult
        Try
            ' The full path under the system directory is used, so powercfg.exe is not looked up
            ' through PATH.
            Dim exe As String = Path.Combine(Environment.SystemDirectory, "powercfg.exe")
            Dim psi As New ProcessStartInfo(exe, argument)
            psi.UseShellExecute = False
            psi.CreateNoWindow = True
            psi.RedirectStandardOutput = True
            psi.StandardOutputEncoding = Encoding.UTF8
            Using proc As Process = Process.Start(psi)
                ' Output is read to the end before waiting, so the child cannot stall on a full
                ' output pipe. The wait is 20000 ms, or 20 seconds.
                Dim output As String = proc.StandardOutput.ReadToEnd()
                If Not proc.WaitForExit(20000) Then
                    Try : proc.Kill() : Catch : End Try
                    Return New PowercfgResult(-1, "")
                End If
                Return New PowercfgResult(proc.ExitCode, output)
            End Using
        Catch
            Return New PowercfgResult(-1, "")
        End Try
    End Function

    Private NotInheritable Class PowercfgResult
        Public ReadOnly ExitCode As Integer
        Public ReadOnly Output As String

        Public Sub New(ByVal resultExitCode As Integer, ByVal resultOutput As String)
            Me.ExitCode = resultExitCode
            ' Null output becomes an empty string, so ParseSettingIndex receives "" rather than
            ' Nothing.
            Me.Output = If(resultOutput, String.Empty)
        End Sub
    End Class

End Class

''' The power values saved before sleep was switched off. -1 means the
''' value could not be read.
<DataContract()> _
Public NotInheritable Class VelratoPowerSnapshot
    ''' <summary>
    ''' These -1 defaults apply to new objects. DataContractJsonSerializer does not run field
    ''' initializers when reading, so a member missing from a saved file reads as 0 and is then
    ''' restored as 0.
    ''' </summary>
    Dim _StandbyAc As Integer = -1
    Dim _StandbyDc As Integer = -1
    Dim _HibernateAc As Integer = -1
    Dim _HibernateDc As Integer = -1
    Dim _LidAc As Integer = -1
    ''' <summary>
    ''' This is set when the object is created, which is when ReadCurrent ran.
    ''' </summary>
    Dim _SavedUtc As Date = Date.UtcNow
    <DataMember()> _
    Public Property StandbyAc() As Integer
        Get
            Return Me._StandbyAc
        End Get
        Set(ByVal value As Integer)
            Me._StandbyAc = value
        End Set
    End Property
    <DataMember()> _
    Public Property StandbyDc() As Integer
        Get
            Return Me._StandbyDc
        End Get
        Set(ByVal value As Integer)
            Me._StandbyDc = value
        End Set
    End Property
    <DataMember()> _
    Public Property HibernateAc() As Integer
        Get
            Return Me._HibernateAc
        End Get
        Set(ByVal value As Integer)
            Me._HibernateAc = value
        End Set
    End Property
    <DataMember()> _
    Public Property HibernateDc() As Integer
        Get
            Return Me._HibernateDc
        End Get
        Set(ByVal value As Integer)
            Me._HibernateDc = value
        End Set
    End Property
    <DataMember()> _
    Public Property LidAc() As Integer
        Get
            Return Me._LidAc
        End Get
        Set(ByVal value As Integer)
            Me._LidAc = value
        End Set
    End Property
    <DataMember()> _
    Public Property SavedUtc() As Date
        Get
            Return Me._SavedUtc
        End Get
        Set(ByVal value As Date)
            Me._SavedUtc = value
        End Set
    End Property
End Class
