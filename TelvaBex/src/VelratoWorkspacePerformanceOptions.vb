' Keeps process-wide Workspace performance settings in shared fields, seeding each one from an
' environment variable or a small file under the per-user local application data folder when the
' type is first used. The analytics mode comes from the environment variable, then the saved mode
' file, then IdleAuto, and assigning a new mode saves it. Timed trace recording is driven by a
' JSON-like state file: StartRecording writes an expiry and a screenshot flag, the Load functions
' re-read that file so an unexpired session resumes at the next start, and StopRecording deletes
' it. Turning tracing on starts the trace writer and UI monitoring, and stopping a session turns
' tracing off unless the environment variable forces it on.
Imports System.Globalization
Imports System.IO

''' <summary>
''' Holds shared Workspace performance options.
''' </summary>
Public NotInheritable Class VelratoWorkspacePerformanceOptions
    ''' <summary>
    ''' Read when the type is initialised; a value that parses to a defined mode, in any letter
    ''' case, wins over the saved file.
    ''' </summary>
    Private Const AnalyticsModeEnvironmentVariable As String = "VELRATO_WORKSPACE_ANALYTICS_MODE"
    Private Const AnalyticsModeFileName As String = "analytics-mode.txt"
    ''' <summary>
    ''' Only the exact value "1" counts, compared ordinally; it turns tracing on at startup and
    ''' stops StopRecording from turning it off.
    ''' </summary>
    Private Const PerformanceTraceEnvironmentVariable As String = "VELRATO_WORKSPACE_PERF_TRACE"
    Private Const PerformanceTraceStateFileName As String = "performance-trace.json"

    ''' <summary>
    ''' Taken only by the AnalyticsMode setter.
    ''' </summary>
    Private Shared ReadOnly SettingsSync As New Object()
    ''' <summary>
    ''' Shared initialisers run in declaration order on first use of the type, and each Load
    ''' function reads the environment or state file on its own.
    ''' </summary>
    Private Shared _analyticsMode As VelratoWorkspaceAnalyticsMode = LoadAnalyticsMode()
    Private Shared _enablePerformanceTrace As Boolean = LoadPerformanceTraceEnabled()
    Private Shared _captureScreenshots As Boolean = LoadCaptureScreenshots()
    ''' <summary>
    ''' Nothing when there is no state file, when it cannot be parsed, or when its expiry has
    ''' already passed.
    ''' </summary>
    Private Shared _recordingUntilUtc As Date? = LoadRecordingUntilUtc()

    Private Sub New()
    End Sub

    ''' <summary>Gets or sets the current analytics loading mode.</summary>
    Public Shared Property AnalyticsMode As VelratoWorkspaceAnalyticsMode
        Get
            Return _analyticsMode
        End Get
        Set(value As VelratoWorkspaceAnalyticsMode)
            ' An out-of-range cast such as CType(99, VelratoWorkspaceAnalyticsMode) is stored as
            ' OnDemand instead.
            If Not [Enum].IsDefined(GetType(VelratoWorkspaceAnalyticsMode), value) Then
                value = VelratoWorkspaceAnalyticsMode.OnDemand
            End If

            SyncLock SettingsSync
                ' An unchanged value returns early, so the mode file is not rewritten.
                If _analyticsMode = value Then Return
                _analyticsMode = value
                ' Saving inside the lock keeps the file matching the field when two threads set
                ' different modes.
                SaveAnalyticsMode(value)
            End SyncLock
        End Set
    End Property

    ''' <summary>Gets or sets whether detailed Workspace performance traces are enabled.</summary>
    Public Shared Property EnablePerformanceTrace As Boolean
        Get
            Return _enablePerformanceTrace
        End Get
        Set(value As Boolean)
            ' Assigning False only clears the flag; StopRecording is what stops the timers.
            _enablePerformanceTrace = value

            ' Each True assignment calls both start methods, even when tracing was already on.
            If value Then
                SilaWorkspacePerformanceTrace.StartWriterIfEnabled()
                SilaWorkspacePerformanceTrace.StartUiMonitoringFromMainForm()
            End If
        End Set
    End Property

    Public Shared Sub StartRecording(minutes As Integer, userNo As Long,
                                     Optional captureScreenshots As Boolean = True)
        ' Durations under one minute are clamped, so minutes = 0 or -5 records for one minute from
        ' now.
        Dim untilUtc = DateTime.UtcNow.AddMinutes(Math.Max(1, minutes))

        Try
            Dim statePath = GetPerformanceTraceStatePath()
            Directory.CreateDirectory(Path.GetDirectoryName(statePath))
            ' Hand-built JSON holding the round-trip ("o") expiry, the user number and screenshots
            ' as 1 or 0; the readers search for these exact text markers, so the spacing here must
            ' not change.
            Dim json = "{""until"":""" & untilUtc.ToString("o", CultureInfo.InvariantCulture) &
                        """,""startedBy"":" & userNo.ToString(CultureInfo.InvariantCulture) &
                        ",""screenshots"":" & If(captureScreenshots, "1", "0") & "}"
            File.WriteAllText(statePath, json)
            ' The in-memory expiry is updated only when the file write succeeds.
            _recordingUntilUtc = untilUtc
        Catch ex As Exception
            Trace.WriteLine("Unable to save the performance trace state: " & ex.Message)
        End Try

        ' These steps run even when saving failed, so recording still starts for the current
        ' process.
        _captureScreenshots = captureScreenshots
        ' The session is reset before tracing is enabled, so the writer and monitoring start on a
        ' fresh session.
        SilaWorkspacePerformanceTrace.ResetRecordingSession()
        EnablePerformanceTrace = True
    End Sub

    Public Shared ReadOnly Property CaptureScreenshots As Boolean
        Get
            Return _captureScreenshots
        End Get
    End Property

    Public Shared Sub StopRecording()
        ' Cleared first, so RecordingUntilUtc reports no session even if the file cannot be
        ' deleted.
        _recordingUntilUtc = Nothing
        _captureScreenshots = False

        Try
            Dim statePath = GetPerformanceTraceStatePath()
            ' Removing the file stops the Load functions from resuming this session at the next
            ' start.
            If File.Exists(statePath) Then File.Delete(statePath)
        Catch ex As Exception
            Trace.WriteLine("Unable to remove the performance trace state: " & ex.Message)
        End Try

        ' Tracing forced on by the environment variable stays on after a timed session ends.
        If _enablePerformanceTrace AndAlso
           Not String.Equals(Environment.GetEnvironmentVariable(PerformanceTraceEnvironmentVariable), "1", StringComparison.Ordinal) Then
            EnablePerformanceTrace = False
        End If

        ' Timers are stopped only when tracing ends up off.
        If Not _enablePerformanceTrace Then
            SilaWorkspacePerformanceTrace.StopRecordingTimers()
        End If
    End Sub

    Public Shared ReadOnly Property RecordingUntilUtc As Date?
        Get
            Return _recordingUntilUtc
        End Get
    End Property

    ''' <summary>Gets the lightweight user-idle delay used before automatic background loading starts.</summary>
    Public Shared ReadOnly Property AnalyticsIdleDelay As TimeSpan
        Get
            Return TimeSpan.FromMilliseconds(500)
        End Get
    End Property

    ''' <summary>Gets whether analytics are enabled in the current mode.</summary>
    Public Shared ReadOnly Property AnalyticsEnabled As Boolean
        Get
            ' Every mode except Disabled counts as enabled.
            Return _analyticsMode <> VelratoWorkspaceAnalyticsMode.Disabled
        End Get
    End Property

    ''' <summary>Gets whether analytics automatically start after idle time.</summary>
    Public Shared ReadOnly Property AutoLoadAnalytics As Boolean
        Get
            ' Only IdleAuto, which is also the default when nothing is configured, loads
            ' automatically.
            Return _analyticsMode = VelratoWorkspaceAnalyticsMode.IdleAuto
        End Get
    End Property

    Private Shared Function LoadPerformanceTraceEnabled() As Boolean
        If String.Equals(Environment.GetEnvironmentVariable(PerformanceTraceEnvironmentVariable), "1", StringComparison.Ordinal) Then
            Return True
        End If

        Dim untilUtc = ReadRecordingUntilUtc()
        ' A future expiry in the state file resumes tracing after a restart; an expired one leaves
        ' it off.
        Return untilUtc.HasValue AndAlso untilUtc.Value > DateTime.UtcNow
    End Function

    Private Shared Function LoadRecordingUntilUtc() As Date?
        Dim untilUtc = ReadRecordingUntilUtc()
        ' An expired expiry becomes Nothing, the same as a missing or unreadable file.
        If untilUtc.HasValue AndAlso untilUtc.Value <= DateTime.UtcNow Then Return Nothing
        Return untilUtc
    End Function

    Private Shared Function LoadCaptureScreenshots() As Boolean
        Try
            Dim untilUtc = ReadRecordingUntilUtc()
            ' Screenshots count only for a session that has not expired.
            If Not untilUtc.HasValue OrElse untilUtc.Value <= DateTime.UtcNow Then Return False
            Dim json = File.ReadAllText(GetPerformanceTraceStatePath())
            ' A plain substring test that matches only the exact text "screenshots":1 as
            ' StartRecording writes it.
            Return json.IndexOf("""screenshots"":1", StringComparison.Ordinal) >= 0
        Catch ex As Exception
            Trace.WriteLine("Unable to read the performance trace screenshots flag: " & ex.Message)
        End Try
        Return False
    End Function

    Private Shared Function ReadRecordingUntilUtc() As Date?
        Try
            Dim statePath = GetPerformanceTraceStatePath()
            ' A missing file means no session; any read failure is logged and also yields Nothing.
            If Not File.Exists(statePath) Then Return Nothing

            Dim json = File.ReadAllText(statePath)
            Dim marker = """until"":"""
            Dim markerIndex = json.IndexOf(marker, StringComparison.Ordinal)
            If markerIndex < 0 Then Return Nothing

            ' The index now points at the first character of the timestamp, which ends at the next
            ' double quote.
            markerIndex += marker.Length
            Dim endIndex = json.IndexOf("""", markerIndex, StringComparison.Ordinal)
            ' An equal index would mean an empty value, which is rejected as well.
            If endIndex <= markerIndex Then Return Nothing

            Dim parsed As DateTime
            ' RoundtripKind keeps the UTC kind of the "o" text, so ToUniversalTime leaves a UTC
            ' value unchanged and converts only values with a local kind.
            If DateTime.TryParse(json.Substring(markerIndex, endIndex - markerIndex),
                                 CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, parsed) Then
                Return parsed.ToUniversalTime()
            End If
        Catch ex As Exception
            Trace.WriteLine("Unable to read the performance trace state: " & ex.Message)
        End Try

        Return Nothing
    End Function

    Private Shared Function GetPerformanceTraceStatePath() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "VelratoTechnology", "TelvaBex", "Workspace", PerformanceTraceStateFileName)
    End Function

    Private Shared Function LoadAnalyticsMode() As VelratoWorkspaceAnalyticsMode
        Dim mode As VelratoWorkspaceAnalyticsMode
        ' The environment variable overrides the saved file, and the saved file overrides the
        ' IdleAuto default.
        If TryParseAnalyticsMode(Environment.GetEnvironmentVariable(AnalyticsModeEnvironmentVariable), mode) Then
            Return mode
        End If

        Try
            Dim modePath = GetAnalyticsModePath()
            ' The contents are trimmed, so a trailing newline in the file still parses.
            If File.Exists(modePath) AndAlso TryParseAnalyticsMode(File.ReadAllText(modePath).Trim(), mode) Then
                Return mode
            End If
        Catch ex As Exception
            Trace.WriteLine("Unable to read the local Workspace analytics mode: " & ex.Message)
        End Try

        Return VelratoWorkspaceAnalyticsMode.IdleAuto
    End Function

    Private Shared Sub SaveAnalyticsMode(mode As VelratoWorkspaceAnalyticsMode)
        Try
            Dim modePath = GetAnalyticsModePath()
            Directory.CreateDirectory(Path.GetDirectoryName(modePath))
            ' Saved as the enum member name, which TryParseAnalyticsMode reads back.
            File.WriteAllText(modePath, mode.ToString())
        Catch ex As Exception
            Trace.WriteLine("Unable to save the local Workspace analytics mode: " & ex.Message)
        End Try
    End Sub

    Private Shared Function TryParseAnalyticsMode(value As String, ByRef mode As VelratoWorkspaceAnalyticsMode) As Boolean
        If String.IsNullOrWhiteSpace(value) Then Return False
        ' Enum.TryParse ignores case here and also accepts numeric text such as "7", so IsDefined
        ' rejects numbers that name no member.
        Return [Enum].TryParse(value.Trim(), True, mode) AndAlso [Enum].IsDefined(GetType(VelratoWorkspaceAnalyticsMode), mode)
    End Function

    Private Shared Function GetAnalyticsModePath() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "VelratoTechnology", "TelvaBex", "Workspace", AnalyticsModeFileName)
    End Function
End Class
