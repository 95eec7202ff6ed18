' Gets, verifies, caches and runs the installer for the local web server. Prepare reads a
' version-file URL from an embedded ini resource and downloads and parses that file. It then picks
' one of four outcomes: the installed copy is already current, a verified cached setup is reused,
' a fresh download is made, or, when offline, the latest cached setup is used. Each usable result
' is a VelratoWebServerPrepared that holds a read lock on the setup file. DownloadAndInstall wraps
' Prepare, runs the installer with elevation and judges the outcome from the exit code, the
' located install's version and the setup log. When set, the Test fields override the version URL,
' the trusted origin and the installer exit code.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions

Friend NotInheritable Class VelratoWebServerDownloader
    Private Sub New()
    End Sub

    Public Const IniResourceName As String = "TelvaBex.VelratoWebServer.download.ini"
    Private Const MaxVersionFileBytes As Integer = 4096
    ''' <summary>
    ''' 1610612736 bytes is 1.5 × 1024³, the cap on the downloaded setup size.
    ''' </summary>
    Private Const MaxSetupBytes As Long = 1610612736L
    ''' <summary>
    ''' 1200000 ms is 20 minutes, the longest RunInstaller waits for the installer process.
    ''' </summary>
    Private Const InstallWaitMilliseconds As Integer = 1200000

    ''' <summary>
    ''' When these test fields are set, they replace the ini URL, widen the trusted prefixes and
    ''' short-circuit RunInstaller.
    ''' </summary>
    Friend Shared TestVersionUrl As String
    Friend Shared TestTrustedOrigin As String
    Friend Shared TestInstallerExitCode As Integer?

    ''' <summary>
    ''' Returns the value of the first line matching "VersionUrl = value" in the embedded ini. It
    ''' returns "" when the resource is absent or has no such line, and Prepare treats "" as
    ''' unavailable.
    ''' </summary>
    Public Shared Function VersionUrl() As String
        If Not String.IsNullOrEmpty(TestVersionUrl) Then Return TestVersionUrl
        Using stream = GetType(VelratoWebServerDownloader).Assembly.GetManifestResourceStream(IniResourceName)
            If stream Is Nothing Then Return ""
            Using reader As New StreamReader(stream, Encoding.UTF8)
                For Each line In reader.ReadToEnd().Split({ControlChars.Cr, ControlChars.Lf},
                    StringSplitOptions.RemoveEmptyEntries)
                    ' The value must contain no whitespace. A line like "VersionUrl = a b" fails
                    ' the match and is skipped.
                    Dim m = Regex.Match(line, "^\s*VersionUrl\s*=\s*(\S+)\s*$")
                    If m.Success Then Return m.Groups(1).Value
                Next
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Uses an ordinal, case-sensitive prefix check on the text as given. This applies to the
    ''' version-file URL and to the setup URL inside it, before any request is made; null is treated
    ''' as "".
    ''' </summary>
    Public Shared Function IsTrustedUrl(url As String) As Boolean
        Dim text = If(url, "")
        If text.StartsWith("https://www.dropbox.com/", StringComparison.Ordinal) OrElse
           text.StartsWith("https://dl.dropboxusercontent.com/", StringComparison.Ordinal) Then Return True
        Return Not String.IsNullOrEmpty(TestTrustedOrigin) AndAlso text.StartsWith(TestTrustedOrigin, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Re-checks the URI the response actually came from, after up to five redirects. It requires
    ''' https and an exact allowed host or any subdomain of dropboxusercontent.com, so a redirect
    ''' can broaden the host but not leave these domains.
    ''' </summary>
    Private Shared Function IsTrustedFinalUri(requestUri As Uri) As Boolean
        If requestUri Is Nothing Then Return False
        If Not String.IsNullOrEmpty(TestTrustedOrigin) AndAlso
           requestUri.AbsoluteUri.StartsWith(TestTrustedOrigin, StringComparison.Ordinal) Then Return True
        If requestUri.Scheme <> Uri.UriSchemeHttps Then Return False
        Dim host = requestUri.Host.ToLowerInvariant()
        Return host = "www.dropbox.com" OrElse host = "dl.dropboxusercontent.com" OrElse
               host.EndsWith(".dropboxusercontent.com", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Expects at least three non-blank lines after removing a leading BOM: version, SHA-256 hex
    ''' and setup URL. Extra lines are ignored. Any failed check returns Nothing rather than
    ''' throwing, and Prepare reports that as invalid online info.
    ''' </summary>
    Public Shared Function ParseVersionFile(text As String) As SilaWebServerVersionInfo
        Dim lines = If(text, "").TrimStart(ChrW(&HFEFF)) _
            .Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries) _
            .Select(Function(l) l.Trim()) _
            .Where(Function(l) l <> "").ToArray()
        If lines.Length < 3 Then Return Nothing
        Dim info As New SilaWebServerVersionInfo With {
            .Version = lines(0),
            .Sha256 = lines(1).ToLowerInvariant(),
            .Url = lines(2)}
        If Not IsDottedVersion(info.Version) Then Return Nothing
        If Not Regex.IsMatch(info.Sha256, "^[0-9a-f]{64}$") Then Return Nothing
        If Not IsTrustedUrl(info.Url) Then Return Nothing
        Return info
    End Function

    ''' <summary>
    ''' Exactly four dot-separated parts of at most nine digits each, so every part fits in an
    ''' Integer for CompareVersions.
    ''' </summary>
    Public Shared Function IsDottedVersion(text As String) As Boolean
        Return Regex.IsMatch(If(text, ""), "^\d{1,9}\.\d{1,9}\.\d{1,9}\.\d{1,9}$")
    End Function

    Public Shared Function CompareVersions(a As String, b As String) As Integer
        Dim x = If(a, "").Split("."c)
        Dim y = If(b, "").Split("."c)
        For i = 0 To 3
            Dim xv = 0
            Dim yv = 0
            If i < x.Length Then Integer.TryParse(x(i), xv)
            If i < y.Length Then Integer.TryParse(y(i), yv)
            If xv <> yv Then Return xv.CompareTo(yv)
        Next
        Return 0
    End Function

    Public Shared Function Prepare(progress As Action(Of String),
                                   token As Threading.CancellationToken) As VelratoWebServerPrepared
        ' Wraps the optional callback so later code can report without null checks.
        Dim report As Action(Of String) = Sub(line)
                                              If progress IsNot Nothing Then progress(line)
                                          End Sub
        Dim versionFileUrl = VersionUrl()
        If versionFileUrl = "" OrElse versionFileUrl.Contains("TODO_") OrElse Not IsTrustedUrl(versionFileUrl) Then
            Return VelratoWebServerPrepared.Failed(
                "تنزيل خادم سيلا ويب غير متاح في هذه النسخة من سيلا. ثبّته من ملف تثبيت سيلا على الجهاز الرئيسي (خيار «الجهاز الرئيسي مع سيلا ويب»).", False)
        End If
        ' A unique temp folder is used only when the persistent cache folder cannot be prepared.
        ' The Finally block removes it on every path that neither hands it to a result nor marks
        ' the work done.
        Dim tempRoot = Path.Combine(Path.GetTempPath(), "VelratoWebServer-" & Guid.NewGuid().ToString("N"))
        Dim prepared As VelratoWebServerPrepared = Nothing
        ' Set just before each return that hands back a usable result, so the Finally block leaves
        ' the temp root alone on those paths.
        Dim done = False
        Try
            ' Adds TLS 1.2 to the process-wide protocol set without removing protocols already
            ' enabled.
            ServicePointManager.SecurityProtocol =
                ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            Using http = NewClient()
                report("يقرأ آخر إصدار من خادم سيلا ويب…")
                Dim versionInfo As SilaWebServerVersionInfo
                Try
                    versionInfo = ParseVersionFile(Encoding.UTF8.GetString(
                        Download(http, versionFileUrl, MaxVersionFileBytes, Nothing, token)))
                Catch ex As Exception When Not token.IsCancellationRequested AndAlso
                    (TypeOf ex Is HttpRequestException OrElse TypeOf ex Is TaskCanceledException OrElse
                     TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is WebException OrElse
                     TypeOf ex Is IOException OrElse TypeOf ex Is AggregateException)
                    Dim offline = OfflinePrepared(report)
                    If offline IsNot Nothing Then
                        done = True
                        Return offline
                    End If
                    Throw
                End Try
                If versionInfo Is Nothing Then
                    Return VelratoWebServerPrepared.Failed(
                        "معلومات خادم سيلا ويب على الإنترنت غير صالحة الآن. اضغط «تشغيل سيلا ويب» بعد ساعة، وإن تكرر فتواصل مع دعم سيلا.", True)
                End If
                '// الإصدار المثبت فعلاً أحدث أو يعادله، فلا تنزيل.
                Dim installed = SilaWebLocalServer.Locate()
                ' An install whose version is equal to or newer than the published one ends the
                ' work with Current set, and no lock or file is involved.
                If installed IsNot Nothing AndAlso IsDottedVersion(installed.Version) AndAlso
                   CompareVersions(installed.Version, versionInfo.Version) >= 0 Then
                    done = True
                    Return New VelratoWebServerPrepared With {
                        .Ok = True,
                        .Current = True,
                        .Version = installed.Version,
                        .Message = "خادم سيلا ويب مثبت ومحدّث على هذا الجهاز (الإصدار " & installed.Version & ")."}
                End If
                '// ملف محفوظ على الجهاز ومتحقق من بصمته يُستعمل بدلاً من التنزيل.
                Dim cachedLock = VelratoWebServerDownloadCache.TryOpenValid(versionInfo)
                If cachedLock IsNot Nothing Then
                    report("وجد ملف خادم سيلا ويب " & versionInfo.Version &
                        " محفوظًا على هذا الجهاز ومتحققًا منه؛ لا حاجة لتنزيله من جديد.")
                    done = True
                    Return New VelratoWebServerPrepared With {
                        .Ok = True,
                        .SetupPath = VelratoWebServerDownloadCache.SetupPath(versionInfo),
                        .Version = versionInfo.Version,
                        .Lock = cachedLock,
                        .Persistent = True,
                        .Message = "استُعمل ملف خادم سيلا ويب " & versionInfo.Version &
                            " المحفوظ على هذا الجهاز (متحقق من بصمته)."}
                End If
                ' An empty folder path means the cache is unavailable, so the download goes to the
                ' temp root under its final name instead of a ".partial" name.
                Dim folder = VelratoWebServerDownloadCache.PrepareFolder(versionInfo)
                Dim persistent = folder <> ""
                Dim destination = If(persistent, folder, tempRoot)
                Directory.CreateDirectory(destination)
                Dim setupPath = Path.Combine(destination,
                    "VelratoWebServer-Setup.exe" & If(persistent, ".partial", ""))
                ' Starts at -1, and -1 \ 10 is 0 in VB, so 0–9% are not reported. Traced: at 12%,
                ' 1 ≠ 0, so it reports and stores 12; 19% gives 1 and is silent; 20% gives 2 and
                ' reports again. This makes one report per ten-percent step.
                Dim percentReported = -1
                File.WriteAllBytes(setupPath, Download(http, versionInfo.Url, MaxSetupBytes,
                    Sub(percent)
                        If percent \ 10 <> percentReported \ 10 Then
                            percentReported = percent
                            report("ينزل خادم سيلا ويب " & versionInfo.Version & "… " &
                                percent.ToString(CultureInfo.InvariantCulture) & "%")
                        End If
                    End Sub, token))
                ' Read access with Read|Delete sharing lets others read the file but not open it
                ' for writing. The hashed bytes therefore stay the same until the lock is released
                ' after installing.
                Dim setupLock = New FileStream(setupPath, FileMode.Open, FileAccess.Read,
                    FileShare.Read Or FileShare.Delete)
                ' Assigned before the checks so the Finally block disposes it, releasing the lock
                ' and deleting the temp folder, if any check fails or throws.
                prepared = New VelratoWebServerPrepared With {
                    .SetupPath = setupPath,
                    .Folder = If(persistent, "", tempRoot),
                    .Version = versionInfo.Version,
                    .Lock = setupLock,
                    .Persistent = persistent}
                If Not VelratoWebServerDownloadCache.ShaMatches(setupLock, versionInfo.Sha256) Then
                    ' A bad persistent download is removed here along with its cache folder.
                    ' Prepared stays non-Nothing, so the second Dispose in Finally does nothing
                    ' more because Lock is already cleared.
                    If persistent Then
                        prepared.Dispose()
                        VelratoWebServerPrepared.DeleteFolder(destination)
                    End If
                    Return VelratoWebServerPrepared.Failed(
                        "ملف خادم سيلا ويب المنزل لا يطابق بصمته المعلنة، فلم يُستعمل. اضغط «تشغيل سيلا ويب» بعد ساعة لتنزيله من جديد.", True)
                End If
                If Not VelratoWebServerDownloadCache.VersionMatches(setupPath, versionInfo.Version) Then
                    If persistent Then
                        prepared.Dispose()
                        VelratoWebServerPrepared.DeleteFolder(destination)
                    End If
                    Return VelratoWebServerPrepared.Failed(
                        "ملف خادم سيلا ويب المنزل لا يطابق إصداره المعلن، فلم يُستعمل. اضغط «تشغيل سيلا ويب» بعد ساعة.", True)
                End If
                If persistent Then
                    If VelratoWebServerDownloadCache.Commit(setupPath, versionInfo) Then
                        prepared.SetupPath = VelratoWebServerDownloadCache.SetupPath(versionInfo)
                    Else
                        prepared.Persistent = False
                        prepared.Folder = destination
                    End If
                End If
                prepared.Ok = True
                prepared.Message = "نُزّل خادم سيلا ويب " & versionInfo.Version & " وتُحقق من بصمته."
                ' Clearing prepared before returning moves ownership of the lock and folder to the
                ' caller, so the Finally block does not dispose the returned object.
                Dim result = prepared
                prepared = Nothing
                done = True
                Return result
            End Using
        Catch ex As OperationCanceledException When token.IsCancellationRequested
            Return VelratoWebServerPrepared.Failed("أُلغي تنزيل خادم سيلا ويب؛ لم يُثبَّت شيء.", True)
        Catch ex As Exception When TypeOf ex Is HttpRequestException OrElse
                                 TypeOf ex Is TaskCanceledException OrElse
                                 TypeOf ex Is OperationCanceledException OrElse
                                 TypeOf ex Is WebException OrElse TypeOf ex Is IOException OrElse
                                 TypeOf ex Is InvalidDataException OrElse
                                 TypeOf ex Is AggregateException
            Return VelratoWebServerPrepared.Failed(
                "تعذر تنزيل خادم سيلا ويب الآن (الإنترنت أو الرابط). اضغط «تشغيل سيلا ويب» عند توفر الإنترنت.", True)
        Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse
                                 TypeOf ex Is Win32Exception OrElse
                                 TypeOf ex Is InvalidOperationException
            Return VelratoWebServerPrepared.Failed(
                "تعذر تجهيز ملف خادم سيلا ويب على هذا الجهاز. ثبّته من ملف تثبيت سيلا على الجهاز الرئيسي.", True)
        Finally
            ' Either prepared still owns the lock and folder and is disposed, or no result was
            ' handed back and the temp root is deleted.
            If prepared IsNot Nothing Then
                prepared.Dispose()
            ElseIf Not done Then
                VelratoWebServerPrepared.DeleteFolder(tempRoot)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no latest record exists or its cached file fails validation, which
    ''' tells Prepare to rethrow the network error.
    ''' </summary>
    Private Shared Function OfflinePrepared(report As Action(Of String)) As VelratoWebServerPrepared
        Dim latest = VelratoWebServerDownloadCache.ReadLatest()
        If latest Is Nothing Then Return Nothing
        Dim setupLock = VelratoWebServerDownloadCache.TryOpenValid(latest)
        If setupLock Is Nothing Then Return Nothing
        report("لا يوجد إنترنت الآن؛ يُستعمل ملف خادم سيلا ويب " & latest.Version & " المحفوظ على هذا الجهاز.")
        Return New VelratoWebServerPrepared With {
            .Ok = True,
            .SetupPath = VelratoWebServerDownloadCache.SetupPath(latest),
            .Version = latest.Version,
            .Lock = setupLock,
            .Persistent = True,
            .Message = "لا يوجد إنترنت؛ استُعمل ملف خادم سيلا ويب " & latest.Version & " المحفوظ على هذا الجهاز (متحقق من بصمته)."}
    End Function

    ''' <summary>
    ''' Passes no cancellation token. The Using block keeps the setup file locked for the whole
    ''' install and then releases it and removes any temporary folder.
    ''' </summary>
    Public Shared Function DownloadAndInstall(progress As Action(Of String)) As SilaWebProvisionResult
        Using prepared = Prepare(progress, Threading.CancellationToken.None)
            If Not prepared.Ok Then Return New SilaWebProvisionResult(False, prepared.Message)
            ' An already-current install counts as success without running the installer.
            If prepared.Current Then Return New SilaWebProvisionResult(True, prepared.Message)
            If progress IsNot Nothing Then
                progress("يثبّت خادم سيلا ويب " & prepared.Version & " (يطلب ويندوز إذن المسؤول للتثبيت)…")
            End If
            Try
                Return InstallOutcome(RunInstaller(prepared.SetupPath, prepared.Version), prepared.Version)
            Catch ex As SilaWebUacDeclinedException
                Return New SilaWebProvisionResult(False,
                    "لم يُمنح إذن المسؤول، فلم يُثبَّت خادم سيلا ويب. اضغط «خادم سيلا ويب» مرة أخرى ووافق على طلب ويندوز.")
            Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse
                                     TypeOf ex Is Win32Exception OrElse
                                     TypeOf ex Is InvalidOperationException
                Return New SilaWebProvisionResult(False,
                    "تعذر تثبيت خادم سيلا ويب على هذا الجهاز. ثبّته من ملف تثبيت سيلا على الجهاز الرئيسي.")
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Success needs all three: exit code 0, a located install, and that install's version equal to
    ''' the expected one. Otherwise the message shows the reason taken from the log or, if none is
    ''' found, the log path.
    ''' </summary>
    Friend Shared Function InstallOutcome(exitCode As Integer, version As String) As SilaWebProvisionResult
        Dim installed = SilaWebLocalServer.Locate()
        If exitCode = 0 AndAlso installed IsNot Nothing AndAlso CompareVersions(installed.Version, version) = 0 Then
            Return New SilaWebProvisionResult(True, "ثُبّت خادم سيلا ويب " & version & " على هذا الجهاز.")
        End If
        Dim reason = ReadSetupFailureReason(ReadSetupLog())
        Return New SilaWebProvisionResult(False,
            "لم يكتمل تثبيت خادم سيلا ويب (رمز " & exitCode.ToString(CultureInfo.InvariantCulture) & ")." &
            If(reason.Length > 0, " السبب: " & reason, " سجل التثبيت: " & SetupLogPath()) &
            " عالج السبب ثم اضغط «تشغيل سيلا ويب».")
    End Function

    Private Shared Function NewClient() As HttpClient
        Dim handler As New HttpClientHandler() With {
            .AllowAutoRedirect = True,
            .MaxAutomaticRedirections = 5
        }
        ' The client's own timeout is disabled because each Download call sets its own time limit
        ' through a linked token. True makes the client dispose the handler.
        Return New HttpClient(handler, True) With {
            .Timeout = Threading.Timeout.InfiniteTimeSpan
        }
    End Function

    Private Shared Function Download(http As HttpClient, url As String, maxBytes As Long,
                                     progress As Action(Of Integer),
                                     token As Threading.CancellationToken) As Byte()
        ' Requests capped at MaxVersionFileBytes or less get 30 seconds, and larger ones get 40
        ' minutes. Either the timeout or the caller's token cancels the request and every read.
        Using timeout As New Threading.CancellationTokenSource(
            If(maxBytes <= MaxVersionFileBytes, TimeSpan.FromSeconds(30), TimeSpan.FromMinutes(40)))
            Using linked = Threading.CancellationTokenSource.CreateLinkedTokenSource(timeout.Token, token)
                ' ResponseHeadersRead allows the status, final host and declared length to be
                ' checked before any of the body is read.
                Using response = http.GetAsync(url, HttpCompletionOption.ResponseHeadersRead,
                    linked.Token).GetAwaiter().GetResult()
                    If Not response.IsSuccessStatusCode Then _
                        Throw New HttpRequestException("status " &
                            CInt(response.StatusCode).ToString(CultureInfo.InvariantCulture))
                    If Not IsTrustedFinalUri(response.RequestMessage.RequestUri) Then _
                        Throw New HttpRequestException("untrusted host")
                    ' -1 when the server sends no Content-Length. Progress is then never reported,
                    ' but the running size check below still applies.
                    Dim total = response.Content.Headers.ContentLength.GetValueOrDefault(-1L)
                    If total > maxBytes Then Throw New InvalidDataException("too large")
                    Using stream = response.Content.ReadAsStreamAsync().GetAwaiter().GetResult()
                        Using memory As New IO.MemoryStream()
                            Dim buffer(81919) As Byte
                            Do
                                Dim read = stream.ReadAsync(buffer, 0, buffer.Length, linked.Token) _
                                    .GetAwaiter().GetResult()
                                If read <= 0 Then Exit Do
                                memory.Write(buffer, 0, read)
                                ' Checked after every chunk, so a body with no declared length or
                                ' an understated one still stops as soon as it exceeds the cap.
                                If memory.Length > maxBytes Then Throw New InvalidDataException("too large")
                                If progress IsNot Nothing AndAlso total > 0L Then
                                    ' Percent of the declared length. For example, 40 MB read of a
                                    ' 160 MB total gives 25.
                                    progress(CInt(memory.Length * 100L \ total))
                                End If
                            Loop
                            Return memory.ToArray()
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A fixed per-user path shared by ResetSetupLog, the installer's log switch, ReadSetupLog and
    ''' the failure message.
    ''' </summary>
    Public Shared Function SetupLogPath() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "Velrato Technology", "TelvaBex", "webserver-setup.log")
    End Function

    ''' <summary>
    ''' Returns "" if the log is missing or cannot be read, so callers never see an exception from
    ''' here.
    ''' </summary>
    Friend Shared Function ReadSetupLog() As String
        Try
            Dim logPath = SetupLogPath()
            If Not File.Exists(logPath) Then Return ""
            '// FileShare.ReadWrite: يُقرأ السجل ولو لم يُغلق بعد.
            Using stream As New FileStream(logPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using reader As New StreamReader(stream, Encoding.UTF8, True)
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As IOException
            Return ""
        Catch ex As UnauthorizedAccessException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Finds the last line containing "suppressed message box" and scans the indented lines after
    ''' it. The first whitespace-only indented line sets the flag, and each later non-blank indented
    ''' line overwrites the reason, so the last one wins. Traced: "… suppressed message box", " A",
    ''' " ", " B" gives "B". A block without a blank indented line gives "".
    ''' </summary>
    Friend Shared Function ReadSetupFailureReason(logText As String) As String
        Dim lines = If(logText, "").Replace(ControlChars.CrLf, ControlChars.Lf).Split(ControlChars.Lf)
        For i = lines.Length - 1 To 0 Step -1
            If lines(i).IndexOf("suppressed message box", StringComparison.Ordinal) >= 0 Then
                Dim reason = ""
                Dim arabic = False
                Dim j = i + 1
                While j < lines.Length AndAlso lines(j).StartsWith(" ", StringComparison.Ordinal)
                    Dim detail = lines(j).Trim()
                    If detail.Length = 0 Then
                        arabic = True
                    ElseIf arabic Then
                        reason = detail
                    End If
                    j += 1
                End While
                Return reason
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Deleting the old log means a later read reflects only this run. Errors are ignored and the
    ''' path is still returned for the installer to write to.
    ''' </summary>
    Friend Shared Function ResetSetupLog() As String
        Dim logPath = SetupLogPath()
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(logPath))
            If File.Exists(logPath) Then File.Delete(logPath)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        Return logPath
    End Function

    Friend Shared Function SetupArguments(logPath As String) As String
        ' Quiet-mode switches plus the log path in quotes, so a profile path containing spaces
        ' stays one argument.
        Return "/VERYSILENT /SUPPRESSMSGBOXES /NORESTART /LOG=""" & logPath & """"
    End Function

    Friend Shared Function RunInstaller(setupPath As String, version As String) As Integer
        ' When the test exit code is 0, the fake install is registered at the setup's folder so
        ' InstallOutcome's version check can pass.
        If TestInstallerExitCode.HasValue Then
            If TestInstallerExitCode.Value = 0 Then
                SilaWebLocalServer.TestInstall = New SilaWebServerInstall With {
                    .InstallDir = Path.GetDirectoryName(setupPath),
                    .Version = version}
            End If
            Return TestInstallerExitCode.Value
        End If
        Dim arguments = SetupArguments(ResetSetupLog())
        Dim startInfo As ProcessStartInfo
        ' An already-elevated process starts the installer directly with no window. Otherwise the
        ' elevated start info from SilaWebLocalServer is used.
        If SilaWebLocalServer.IsElevated() Then
            startInfo = New ProcessStartInfo(setupPath, arguments) With {
                .UseShellExecute = False,
                .CreateNoWindow = True
            }
        Else
            startInfo = SilaWebLocalServer.ElevatedStartInfo(setupPath, arguments)
        End If
        Using installerProcess = SilaWebLocalServer.StartElevated(startInfo)
            ' If the process is still running after 20 minutes, the fixed code 1460 is returned
            ' without reading ExitCode.
            If Not installerProcess.WaitForExit(InstallWaitMilliseconds) Then Return 1460
            Return installerProcess.ExitCode
        End Using
    End Function
End Class

''' <summary>
''' The result of Prepare. It owns the read lock on the setup file and, when the file is temporary,
''' the folder to delete, and the caller must dispose it after the installer runs.
''' </summary>
Friend NotInheritable Class VelratoWebServerPrepared
    Implements IDisposable

    Public Property Ok As Boolean
    ''' <summary>
    ''' True only when the installed version is equal to or newer than the published one. In that
    ''' case there is no setup file.
    ''' </summary>
    Public Property Current As Boolean
    ''' <summary>
    ''' Set only through Failed. Prepare passes False only for the case where the download URL is
    ''' unavailable.
    ''' </summary>
    Public Property NeedsUser As Boolean
    Public Property Message As String = ""
    Public Property Version As String = ""
    '// موقع ملف التثبيت: داخل الذاكرة الدائمة (persistent) أو الجذر المؤقت.
    Public Property SetupPath As String = ""
    '// مجلد مؤقت يُزال عند Dispose، فتُملأ الخاصية حيث يكون الملف مؤقتاً فقط.
    Public Property Folder As String = ""
    '// قفل ملف التثبيت بين Prepare وRunInstaller.
    Public Property Lock As IO.FileStream
    '// True حين الملف في الذاكرة الدائمة: لا يُزال عند Dispose.
    Public Property Persistent As Boolean

    Public Shared Function Failed(message As String, needsUser As Boolean) As VelratoWebServerPrepared
        Return New VelratoWebServerPrepared With {.Ok = False, .Message = message, .NeedsUser = needsUser}
    End Function

    ''' <summary>
    ''' Ignores empty or missing paths, and ignores IO and access errors, so cleanup never throws.
    ''' </summary>
    Public Shared Sub DeleteFolder(folder As String)
        Try
            If Not String.IsNullOrEmpty(folder) AndAlso Directory.Exists(folder) Then
                Directory.Delete(folder, True)
            End If
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Releases the lock before deleting so the file can be removed. Clearing Lock and Folder makes
    ''' a second Dispose harmless.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Lock IsNot Nothing Then
            Lock.Dispose()
            Lock = Nothing
        End If
        If Not Persistent Then DeleteFolder(Folder)
        Folder = ""
    End Sub
End Class
