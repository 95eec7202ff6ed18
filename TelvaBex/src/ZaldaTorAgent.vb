''' <summary>
''' Support-agent hooks: login diagnostics start when a sign-in meets a problem and stop
''' once a sign-in succeeds. Each window is written to the trace with its duration.
''' </summary>
Public NotInheritable Class ZaldaTorAgent
    Private Shared ReadOnly StateLock As New Object
    Private Shared _loginDiagnosticsStartedUtc As DateTime?

    Private Sub New()
    End Sub

    ''' <summary>A second start while diagnostics run keeps the first start time.</summary>
    Public Shared Sub StartLoginDiagnostics()
        SyncLock StateLock
            If _loginDiagnosticsStartedUtc.HasValue Then Return
            _loginDiagnosticsStartedUtc = DateTime.UtcNow
        End SyncLock
        Trace.TraceInformation("ZALDATOR_LOGIN_DIAGNOSTICS STARTED Machine=" & Environment.MachineName)
    End Sub

    Public Shared Sub StopLoginDiagnostics()
        Dim started As DateTime?
        SyncLock StateLock
            started = _loginDiagnosticsStartedUtc
            _loginDiagnosticsStartedUtc = Nothing
        End SyncLock
        If started.HasValue Then Trace.TraceInformation("ZALDATOR_LOGIN_DIAGNOSTICS STOPPED Seconds=" & CLng((DateTime.UtcNow - started.Value).TotalSeconds).ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>Opens the local support command log with the program the system gives text files.</summary>
    Public Shared Sub OpenLocalCommandLog()
        If Not IO.File.Exists(ZaldaTorCommandLog.LogPath) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يوجد سجل أوامر على هذا الجهاز بعد.", "سجل الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Process.Start(New ProcessStartInfo(ZaldaTorCommandLog.LogPath) With {.UseShellExecute = True})
    End Sub

    ''' <summary>
    ''' Publishes the headless service's device identity (no Windows or program user) into the
    ''' machine-wide support folder keyed like the ticket screen's, so support can tell which
    ''' device and version serve the company. Codes and the connection stay out of the file: only
    ''' the key derived from them names the folder.
    ''' </summary>
    Public Shared Sub PublishServiceIdentityOnly(activationConnection As String, appCode As String, activationCode As String,
                                                 fingerprint As String, clientVersion As String)
        Dim isUnregistered = String.IsNullOrWhiteSpace(activationCode)
        Dim key = ZaldaTorStorageScope.ComputeKey(activationConnection, If(isUnregistered, "TelvaBex", appCode),
                                                  If(isUnregistered, "SUPPORT-UNREGISTERED-V1", activationCode), fingerprint)
        Dim folder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                     "Velrato Technology", "TelvaBex", "Support", key)
        IO.Directory.CreateDirectory(folder)
        Dim identity As New Newtonsoft.Json.Linq.JObject From {
            {"kind", "service"},
            {"deviceName", Environment.MachineName},
            {"appCode", If(isUnregistered, "TelvaBex", If(appCode, ""))},
            {"isUnregistered", isUnregistered},
            {"clientVersion", If(clientVersion, "")},
            {"publishedUtc", DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture)}}
        IO.File.WriteAllText(IO.Path.Combine(folder, "service-identity.json"), identity.ToString(), New Text.UTF8Encoding(False))
        Trace.TraceInformation("ZALDATOR_SERVICE_IDENTITY PUBLISHED Machine=" & Environment.MachineName)
    End Sub
End Class
