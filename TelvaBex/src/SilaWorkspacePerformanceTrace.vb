Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' The workspace performance log: while VelratoWorkspacePerformanceOptions.EnablePerformanceTrace
''' is on, timed events, slow SQL, errors and UI stalls are appended as tab-separated lines
''' (UTC time, event, subject, detail) to a log beside the trace state file; problem dialogs are
''' also saved as screenshots while a recording asks for them. The export hands support a copy of
''' the log followed by the screenshots.
''' </summary>
Public NotInheritable Class SilaWorkspacePerformanceTrace
    ''' <summary>A query taking this long or longer is logged as slow.</summary>
    Private Const SlowSqlMilliseconds As Long = 1000L
    ''' <summary>A UI timer tick this late means the UI thread was blocked.</summary>
    Private Const UiStallMilliseconds As Long = 2000L
    Private Const LogFileName As String = "performance-trace.log"
    Private Const ScreenshotFolderName As String = "Screenshots"
    Private Shared ReadOnly ErrorEvents As String() = {"sql.error", "crash", "problem.error"}

    Private Shared ReadOnly Sync As New Object()
    Private Shared _recordedErrors As Integer
    Private Shared _mainForm As WeakReference(Of Form)
    Private Shared _uiTimer As System.Windows.Forms.Timer
    Private Shared _lastTickUtc As Date

    Private Sub New()
    End Sub

    Private Shared ReadOnly Property Folder As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                "VelratoTechnology", "TelvaBex", "Workspace")
        End Get
    End Property

    Private Shared ReadOnly Property LogPath As String
        Get
            Return Path.Combine(Folder, LogFileName)
        End Get
    End Property

    Private Shared ReadOnly Property ScreenshotFolder As String
        Get
            Return Path.Combine(Folder, ScreenshotFolderName)
        End Get
    End Property

    ''' <summary>Errors recorded since the recording session began.</summary>
    Public Shared ReadOnly Property RecordedErrorCount As Integer
        Get
            SyncLock Sync
                Return _recordedErrors
            End SyncLock
        End Get
    End Property

    Public Shared Sub Write(eventName As String, subject As String, detail As String)
        If Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then Return
        Dim line = String.Join(vbTab, Date.UtcNow.ToString("o", CultureInfo.InvariantCulture), Clean(eventName), Clean(subject), Clean(detail))
        SyncLock Sync
            If Array.IndexOf(ErrorEvents, eventName) >= 0 Then _recordedErrors += 1
            Try
                Directory.CreateDirectory(Folder)
                File.AppendAllText(LogPath, line & Environment.NewLine, New UTF8Encoding(False))
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Trace.WriteLine("Unable to write the workspace performance log: " & ex.Message)
            End Try
        End SyncLock
    End Sub

    ''' <summary>Tabs and line breaks would split a log line, so they become spaces.</summary>
    Private Shared Function Clean(value As String) As String
        Return If(value, String.Empty).Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    Public Shared Sub WriteSlowSqlIfSlow(source As String, elapsedMilliseconds As Long, rows As Integer, sql As String)
        If elapsedMilliseconds < SlowSqlMilliseconds Then Return
        Write("sql.slow", source, "ms=" & elapsedMilliseconds.ToString(CultureInfo.InvariantCulture) &
              " rows=" & rows.ToString(CultureInfo.InvariantCulture) & " sql=" & sql)
    End Sub

    Public Shared Sub WriteSqlError(caller As String, message As String)
        Write("sql.error", caller, message)
    End Sub

    Public Shared Sub WriteCrash(exception As Exception)
        If exception Is Nothing Then Return
        Write("crash", exception.GetType().FullName, exception.Message)
    End Sub

    ''' <summary>The process's memory and handle use at this point.</summary>
    Public Shared Sub WriteResourceSnapshot(eventName As String, subject As String)
        If Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then Return
        Using current = Process.GetCurrentProcess()
            Write(eventName, subject, "workingSetKb=" & (current.WorkingSet64 \ 1024L).ToString(CultureInfo.InvariantCulture) &
                  " managedKb=" & (GC.GetTotalMemory(False) \ 1024L).ToString(CultureInfo.InvariantCulture) &
                  " handles=" & current.HandleCount.ToString(CultureInfo.InvariantCulture))
        End Using
    End Sub

    ''' <summary>
    ''' Logs a problem dialog; an error-level one counts as a recorded error, and while the recording
    ''' asks for screenshots the dialog is saved as one.
    ''' </summary>
    Public Shared Sub RecordProblemDialogWithSeverity(dialog As Form, owner As IWin32Window, message As String, reference As String, severity As MessageBoxIcon)
        Dim isError = severity = MessageBoxIcon.Error
        Write(If(isError, "problem.error", "problem.dialog"), reference, message)
        If Not isError OrElse dialog Is Nothing OrElse dialog.IsDisposed OrElse
           Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace OrElse
           Not VelratoWorkspacePerformanceOptions.CaptureScreenshots Then Return
        Try
            Directory.CreateDirectory(ScreenshotFolder)
            Using picture As New Bitmap(Math.Max(1, dialog.Width), Math.Max(1, dialog.Height))
                dialog.DrawToBitmap(picture, New Rectangle(0, 0, picture.Width, picture.Height))
                picture.Save(Path.Combine(ScreenshotFolder, Date.UtcNow.ToString("yyyyMMdd-HHmmssfff", CultureInfo.InvariantCulture) & ".png"), Imaging.ImageFormat.Png)
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is Runtime.InteropServices.ExternalException
            Trace.WriteLine("Unable to save the problem screenshot: " & ex.Message)
        End Try
    End Sub

    ''' <summary>A new recording starts from an empty log, no screenshots and no errors.</summary>
    Public Shared Sub ResetRecordingSession()
        SyncLock Sync
            _recordedErrors = 0
            Try
                If File.Exists(LogPath) Then File.Delete(LogPath)
                If Directory.Exists(ScreenshotFolder) Then Directory.Delete(ScreenshotFolder, True)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Trace.WriteLine("Unable to clear the previous performance recording: " & ex.Message)
            End Try
        End SyncLock
    End Sub

    Public Shared Sub StartWriterIfEnabled()
        Write("trace.start", Application.ProductVersion, Environment.MachineName)
    End Sub

    Public Shared Sub SetMainFormForMonitoring(form As Form)
        _mainForm = If(form Is Nothing, Nothing, New WeakReference(Of Form)(form))
    End Sub

    Public Shared Sub StartUiMonitoringFromMainForm()
        Dim form As Form = Nothing
        If _mainForm Is Nothing OrElse Not _mainForm.TryGetTarget(form) OrElse form.IsDisposed OrElse Not form.IsHandleCreated Then Return
        If form.InvokeRequired Then
            form.BeginInvoke(New MethodInvoker(Sub() StartUiMonitoring(form)))
        Else
            StartUiMonitoring(form)
        End If
    End Sub

    ''' <summary>
    ''' A one-second timer on the UI thread; a tick arriving much later than due means the UI
    ''' was blocked that long, and is logged as a stall. Runs only while tracing is on.
    ''' </summary>
    Public Shared Sub StartUiMonitoring(form As Form)
        If form Is Nothing OrElse Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace OrElse _uiTimer IsNot Nothing Then Return
        Dim subject = form.Name
        _lastTickUtc = Date.UtcNow
        _uiTimer = New System.Windows.Forms.Timer With {.Interval = 1000}
        AddHandler _uiTimer.Tick,
            Sub()
                Dim now = Date.UtcNow
                Dim late = CLng((now - _lastTickUtc).TotalMilliseconds) - _uiTimer.Interval
                _lastTickUtc = now
                If late >= UiStallMilliseconds Then Write("ui.stall", subject, "ms=" & late.ToString(CultureInfo.InvariantCulture))
            End Sub
        _uiTimer.Start()
    End Sub

    Public Shared Sub StopUiMonitoring()
        If _uiTimer Is Nothing Then Return
        _uiTimer.Stop()
        _uiTimer.Dispose()
        _uiTimer = Nothing
    End Sub

    Public Shared Sub StopRecordingTimers()
        StopUiMonitoring()
    End Sub

    Public Shared Function CurrentLogBytes() As Long
        Try
            Return If(File.Exists(LogPath), New FileInfo(LogPath).Length, 0L)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return 0L
        End Try
    End Function

    Public Shared Function ScreenshotCount() As Integer
        Return If(Directory.Exists(ScreenshotFolder), Directory.GetFiles(ScreenshotFolder, "*.png").Length, 0)
    End Function

    ''' <summary>A copy of the log for support, so writing can go on; "" when there is no log yet.</summary>
    Public Shared Function ExportForSupport() As String
        SyncLock Sync
            If CurrentLogBytes() = 0L Then Return String.Empty
            Dim copy = Path.Combine(Path.GetTempPath(), "performance-trace-" & Date.UtcNow.ToString("yyyyMMdd-HHmmss", CultureInfo.InvariantCulture) & ".log")
            Try
                File.Copy(LogPath, copy, True)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Trace.WriteLine("Unable to export the performance log: " & ex.Message)
                Return String.Empty
            End Try
            Return copy
        End SyncLock
    End Function

    ''' <summary>The exported log first, then the screenshots; empty when there is no log.</summary>
    Public Shared Function ExportForSupportWithScreenshots() As List(Of String)
        Dim files As New List(Of String)
        Dim log = ExportForSupport()
        If log = String.Empty Then Return files
        files.Add(log)
        If Directory.Exists(ScreenshotFolder) Then files.AddRange(Directory.GetFiles(ScreenshotFolder, "*.png").OrderBy(Function(name) name, StringComparer.Ordinal))
        Return files
    End Function

    Public Shared Function CountRecordedErrors(logPath As String) As Integer
        If String.IsNullOrEmpty(logPath) OrElse Not File.Exists(logPath) Then Return 0
        Return File.ReadLines(logPath).Count(Function(line)
                                                 Dim parts = line.Split(ControlChars.Tab)
                                                 Return parts.Length > 1 AndAlso Array.IndexOf(ErrorEvents, parts(1)) >= 0
                                             End Function)
    End Function

    ''' <summary>A short text for support: where the log is, its size, its errors and its last lines.</summary>
    Public Shared Function BuildSupportSummary(logPath As String) As String
        Dim text As New StringBuilder()
        text.AppendLine("سجل الأداء: " & logPath)
        If String.IsNullOrEmpty(logPath) OrElse Not File.Exists(logPath) Then Return text.ToString()
        Dim lines = File.ReadAllLines(logPath)
        text.AppendLine("الحجم: " & (New FileInfo(logPath).Length \ 1024L).ToString("N0", CultureInfo.InvariantCulture) & " ك.ب · الأخطاء: " & CountRecordedErrors(logPath).ToString(CultureInfo.InvariantCulture))
        For Each line In lines.Skip(Math.Max(0, lines.Length - 20))
            text.AppendLine(line)
        Next
        Return text.ToString()
    End Function
End Class
