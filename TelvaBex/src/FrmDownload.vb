' Downloads and prepares a program update while showing progress, then closes the form, which
' exits the whole application once an update is ready. Load picks one of three paths. Products for
' which IsSilaProduct holds either stage changed files on a background thread through
' SilaClientDeltaUpdate or download a full setup executable to a temp folder. Other builds
' download an archive beside the program and extract it. The delta path falls back to the
' installer download on any failure, so the mode flags change during a run. Every failure goes
' through CompleteFailedDownload, which logs, removes the partial download folder and closes
' without marking the update ready.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports DevExpress.XtraEditors

Public Class FrmDownload

    ''' <summary>
    ''' One client serves every download in a run. Its progress and completion handlers are attached
    ''' once in Load, before the first download starts.
    ''' </summary>
    Private ReadOnly client As New WebClient
    ''' <summary>
    ''' Staging folder beside the program, used for the extracted archive in non-Sila mode and as
    ''' the delta target in delta mode.
    ''' </summary>
    Private ReadOnly downloadPath As String = Path.Combine(Application.StartupPath, "TelvaBex-Update")
    ''' <summary>
    ''' Temp folder that holds only the downloaded installer; it is wiped and recreated before each
    ''' installer download.
    ''' </summary>
    Private ReadOnly installerFolder As String = Path.Combine(Path.GetTempPath(), "TelvaBexUpdate")
    Private ReadOnly installerPath As String = Path.Combine(installerFolder, "TelvaBex-Setup.exe")
    Private _installerMode As Boolean
    Private _deltaMode As Boolean
    ''' <summary>
    ''' Set just before a successful Close so that FormClosing exits the whole application; every
    ''' failure path clears it.
    ''' </summary>
    Private _updateReady As Boolean
    ''' <summary>
    ''' Speed is measured from the first progress event, not from the moment the request was made,
    ''' using speedStartBytes as the baseline.
    ''' </summary>
    Private ReadOnly speedTimer As New Stopwatch()
    Private speedStartBytes As Long

    Public Property ExpectedVersion As Version
    Public Property Offer As SilaClientUpdateOffer
    Public Property InstallerUri As String
    ''' <summary>
    ''' May be replaced in Load by the offer's SetupSha256. The hash is checked only when this value
    ''' passes IsSha256Text.
    ''' </summary>
    Public Property ExpectedSha256 As String

    Private Shared Function IsSilaProduct() As Boolean
        Return SilaUpdateProductPolicy.IsSilaProduct()
    End Function

    ''' <summary>
    ''' Refuses to delete anything if the folder or any entry below it is a reparse point. All
    ''' entries are checked before the recursive delete, so a rejection leaves the tree untouched. A
    ''' missing folder is a no-op.
    ''' </summary>
    Private Sub DeleteDirectory(pathValue As String)
        If Directory.Exists(pathValue) Then
            Dim fullPath = Path.GetFullPath(pathValue)
            If (File.GetAttributes(fullPath) And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint Then
                Throw New IOException("Unsafe update directory.")
            End If

            For Each entry In Directory.GetFileSystemEntries(fullPath, "*", SearchOption.AllDirectories)
                If (File.GetAttributes(entry) And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint Then
                    Throw New IOException("Unsafe update entry.")
                End If
            Next

            Directory.Delete(fullPath, True)
        End If
    End Sub

    ''' <summary>
    ''' Keeps only uppercase letters, digits and underscores so event codes stay one token. For
    ''' example, "DELTA_Bad code!" becomes "DELTA_B", and null or an all-stripped code is logged as
    ''' UNSPECIFIED.
    ''' </summary>
    Private Sub LogUpdateEvent(eventCode As String)
        Dim name = If(eventCode, String.Empty)
        name = Regex.Replace(name, "[^A-Z0-9_]", String.Empty)
        If name.Length = 0 Then name = "UNSPECIFIED"
        Trace.TraceWarning("SILA_UPDATE_DOWNLOAD " & name)
    End Sub

    Private Sub client_ProgressChanged(senderValue As Object, e As DownloadProgressChangedEventArgs)
        Try
            If Not speedTimer.IsRunning Then
                speedStartBytes = e.BytesReceived
                speedTimer.Start()
            End If
            ' The 1 ms floor avoids division by zero on the first event. Example: 3,145,728 bytes
            ' received from a 1,048,576-byte baseline after 2 s gives 2,097,152 / 1024 / 2 = 1024
            ' Kb/s.
            Dim elapsedSeconds = Math.Max(speedTimer.Elapsed.TotalSeconds, 0.001)
            lbl_speed.Text = $"{((e.BytesReceived - speedStartBytes) / 1024 / elapsedSeconds).ToString("00")} Kb/s"
            ProgressBarControl1.EditValue = e.ProgressPercentage
            ProgressBarControl1.Update()
            lbl_downloaded.Text = $"{(e.BytesReceived / 1024 / 1024).ToString("00")} MB's   /   {(e.TotalBytesToReceive / 1024 / 1024).ToString("00")} MB's"
        Catch
            LogUpdateEvent("PROGRESS_UI_FAILED")
        End Try
    End Sub

    ''' <summary>
    ''' The client raises this for both installer and archive downloads, so the mode flag decides
    ''' which validation runs. A cancelled or errored download never reaches validation.
    ''' </summary>
    Private Sub client_DownloadCompleted(senderValue As Object, e As AsyncCompletedEventArgs)
        Try
            If e.Cancelled OrElse e.Error IsNot Nothing Then
                CompleteFailedDownload("DOWNLOAD_FAILED")
                Return
            End If

            If _installerMode Then
                CompleteInstallerDownload()
                Return
            End If

            Dim archivePath = Path.Combine(downloadPath, "TelvaBex-Files.rar")
            If Not File.Exists(archivePath) OrElse Not ExtractUpdateArchive(downloadPath, archivePath) Then
                CompleteFailedDownload("EXTRACTION_FAILED")
                Return
            End If

            If Not ValidateExtractedUpdate(downloadPath) Then
                CompleteFailedDownload("EXTRACTED_PACKAGE_REJECTED")
                Return
            End If

            ' The archive is deleted only after the extracted tree passes validation, leaving just
            ' the extracted files in the staging folder.
            File.Delete(archivePath)
            _updateReady = True
            Close()
        Catch ex As Exception
            CompleteFailedDownload("DOWNLOAD_COMPLETION_" & ex.GetType().Name.ToUpperInvariant())
        End Try
    End Sub

    ''' <summary>
    ''' The installer is launched only if ValidateDownloadedInstaller returns no error code; the
    ''' code is appended to the logged event.
    ''' </summary>
    Private Sub CompleteInstallerDownload()
        Dim installerError = ValidateDownloadedInstaller(installerPath)
        If installerError IsNot Nothing Then
            CompleteFailedDownload("INSTALLER_REJECTED_" & installerError)
            Return
        End If

        XtraMessageBox.Show(
            Me,
            "تم تنزيل التحديث. سيُغلق النظام الآن ويبدأ معالج التحديث على مجلد البرنامج الحالي مع الحفاظ على البيانات." & Environment.NewLine &
            "احفظ عملك في أي نافذة أخرى مفتوحة قبل المتابعة.",
            "تحديث نظام سيلا",
            MessageBoxButtons.OK,
            MessageBoxIcon.Information)

        Dim startInfo As New ProcessStartInfo With {
            .FileName = installerPath,
            .Arguments = "/DIR=" & QuoteProcessArgument(Path.GetFullPath(Application.StartupPath).TrimEnd("\"c)),
            .WorkingDirectory = installerFolder,
            .UseShellExecute = True
        }
        Process.Start(startInfo)
        ' The flag is set after the installer starts so that closing the form exits the
        ' application and frees the program folder for the setup.
        _updateReady = True
        Close()
    End Sub

    Private Sub CompleteFailedDownload(eventCode As String)
        LogUpdateEvent(eventCode)
        _updateReady = False
        Try
            ' Delta mode cleans the staging folder. Otherwise the folder that matches the current
            ' download mode is removed.
            If _deltaMode Then
                If Directory.Exists(downloadPath) Then DeleteDirectory(downloadPath)
            Else
                DeleteDirectory(If(_installerMode, installerFolder, downloadPath))
            End If
        Catch ex As Exception
            LogUpdateEvent("FAILED_DOWNLOAD_CLEANUP_" & ex.GetType().Name.ToUpperInvariant())
        End Try
        Close()
    End Sub

    ''' <summary>
    ''' Switches from delta staging to the full installer. The flags are flipped before the download
    ''' starts, so its completion handler takes the installer branch and any failure cleans
    ''' installerFolder.
    ''' </summary>
    Private Sub FallBackToInstaller(eventCode As String)
        LogUpdateEvent(eventCode)
        Try
            If Directory.Exists(downloadPath) Then DeleteDirectory(downloadPath)
        Catch ex As Exception
            LogUpdateEvent("FAILED_DOWNLOAD_CLEANUP_" & ex.GetType().Name.ToUpperInvariant())
        End Try

        _deltaMode = False
        _installerMode = True
        Try
            ' This runs on the delta worker thread, so UI resets and the new download are
            ' marshalled to the form's thread when a handle exists.
            If IsHandleCreated Then
                BeginInvoke(Sub()
                                Try
                                    lbl_speed.Text = String.Empty
                                    lbl_downloaded.Text = String.Empty
                                    ProgressBarControl1.EditValue = 0
                                Catch
                                End Try
                                StartInstallerDownload()
                            End Sub)
            Else
                StartInstallerDownload()
            End If
        Catch
            CompleteFailedDownload("INSTALLER_START_INVOKE_FAILED")
        End Try
    End Sub

    Private Sub StartInstallerDownload()
        Try
            DeleteDirectory(installerFolder)
            Directory.CreateDirectory(installerFolder)
            ' TLS 1.2 is added to the enabled protocols rather than replacing them.
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
            Dim url = "https://downloads.example/TelvaBex-Setup.exe"
            ' The caller- or offer-supplied URI is used only if SilaClientUpdateChannel accepts
            ' it; otherwise the built-in address stays.
            If Not String.IsNullOrWhiteSpace(InstallerUri) AndAlso SilaClientUpdateChannel.IsAllowedUrl(InstallerUri) Then
                url = InstallerUri
            End If
            client.DownloadFileAsync(New Uri(url), installerPath)
        Catch ex As Exception
            CompleteFailedDownload("INSTALLER_START_" & ex.GetType().Name.ToUpperInvariant())
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a background thread. TryStage receives the offer, the install folder and staging
    ''' folder (both without a trailing separator on the first), the running version and a progress
    ''' callback. Any unsuccessful or throwing result falls back to the installer.
    ''' </summary>
    Private Sub RunDeltaDownload()
        Try
            Dim reportProgress As Action(Of Integer, Integer, Long) = AddressOf ReportDeltaProgressValues
            Dim result = SilaClientDeltaUpdate.TryStage(
                Offer,
                Path.GetFullPath(Application.StartupPath).TrimEnd("\"c),
                Path.GetFullPath(downloadPath),
                Convert.ToString(Application.ProductVersion),
                reportProgress)

            If Not result.Success Then
                FallBackToInstaller("DELTA_" & result.FailureCode)
                Return
            End If

            If result.AlreadyCurrent Then
                ReportNoFilesChanged()
                Return
            End If

            ' The web server update is queued only after files were actually staged, not when the
            ' program is already current.
            VelratoClientUpdateChecker.EnqueueWebServerUpdate(Offer.WebServerManifestUrl)
            ReportDeltaReady(result.StagedFiles, result.StagedBytes)
        Catch ex As Exception
            FallBackToInstaller("DELTA_FAILED_" & ex.GetType().Name.ToUpperInvariant())
        End Try
    End Sub

    ''' <summary>
    ''' Called from the worker, so all UI work is posted through BeginInvoke. Example: 3 of 8 files
    ''' gives 37.5, which CInt rounds to 38; zero total files is divided by 1 and gives 0.
    ''' </summary>
    Private Sub ReportDeltaProgressValues(filesDone As Integer, filesTotal As Integer, bytesDone As Long)
        Try
            If Not IsHandleCreated Then Return
            BeginInvoke(Sub()
                            Try
                                lbl_speed.Text = $"{filesDone} / {filesTotal} ملف"
                                lbl_downloaded.Text = $"{(bytesDone / 1024 / 1024).ToString("00")} MB's"
                                ProgressBarControl1.EditValue = CInt(filesDone * 100.0 / Math.Max(filesTotal, 1))
                                ProgressBarControl1.Update()
                            Catch
                            End Try
                        End Sub)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The application exits only after the user acknowledges the message, because the flag is set
    ''' after the dialog returns.
    ''' </summary>
    Private Sub ReportDeltaReady(filesCount As Integer, bytesCount As Long)
        Try
            If IsHandleCreated Then
                BeginInvoke(Sub()
                                Try
                                    XtraMessageBox.Show(
                                        Me,
                                        "تم تنزيل التحديث (" & filesCount.ToString(CultureInfo.InvariantCulture) & " ملفًا)." & Environment.NewLine &
                                        "سيُغلق البرنامج الآن، ويُطبَّق التحديث تلقائيًا عند فتحه المرة القادمة مع الحفاظ على البيانات.",
                                        "تحديث نظام سيلا",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                                    _updateReady = True
                                    Close()
                                Catch ex As Exception
                                    CompleteFailedDownload("DELTA_COMPLETION_UI_FAILED")
                                End Try
                            End Sub)
            Else
                _updateReady = True
                Close()
            End If
        Catch ex As Exception
            CompleteFailedDownload("DELTA_COMPLETION_UI_FAILED")
        End Try
    End Sub

    ''' <summary>
    ''' Nothing new was staged, so the staging folder is discarded and the form closes with
    ''' _updateReady false, leaving the application running.
    ''' </summary>
    Private Sub ReportNoFilesChanged()
        Try
            If Directory.Exists(downloadPath) Then DeleteDirectory(downloadPath)
        Catch
        End Try
        LogUpdateEvent("DELTA_ALREADY_CURRENT")
        Try
            If IsHandleCreated Then
                BeginInvoke(Sub()
                                Try
                                    XtraMessageBox.Show(
                                        Me,
                                        "لا يوجد تحديث جديد.",
                                        "تحديث نظام سيلا",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                                    _updateReady = False
                                    Close()
                                Catch ex As Exception
                                    Close()
                                End Try
                            End Sub)
            Else
                Close()
            End If
        Catch
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the external extractor with overwrite and quiet switches into the staging root. A
    ''' missing extractor, a start failure, a nonzero exit code or a run longer than 900,000 ms (15
    ''' minutes) counts as failure.
    ''' </summary>
    Private Function ExtractUpdateArchive(updateRoot As String, archivePath As String) As Boolean
        Dim executable = ResolveWinRarExecutable()
        If executable Is Nothing Then Return False

        Dim startInfo As New ProcessStartInfo With {
            .FileName = executable,
            .Arguments = "x -o+ -idq " & QuoteProcessArgument(archivePath) & " " & QuoteProcessArgument(Path.GetFullPath(updateRoot).TrimEnd("\"c) & "\"),
            .WorkingDirectory = updateRoot,
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .WindowStyle = ProcessWindowStyle.Hidden
        }

        Using extractProcess = Process.Start(startInfo)
            If extractProcess Is Nothing Then Return False
            If Not extractProcess.WaitForExit(900000) Then
                LogUpdateEvent("EXTRACTION_TIMEOUT")
                Return False
            End If
            Return extractProcess.ExitCode = 0
        End Using
    End Function

    ''' <summary>
    ''' The fixed install locations are checked first; then the registry open command is parsed. Any
    ''' registry error results in null.
    ''' </summary>
    Private Function ResolveWinRarExecutable() As String
        Dim candidates As String() = {
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "WinRAR", "WinRAR.exe"),
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "WinRAR", "WinRAR.exe")
        }

        For Each candidate In candidates
            If Not String.IsNullOrWhiteSpace(candidate) AndAlso File.Exists(candidate) Then
                Return candidate
            End If
        Next

        Try
            Using key = Registry.ClassesRoot.OpenSubKey("WinRAR\Shell\Open\Command", False)
                If key Is Nothing Then Return Nothing
                Dim command = Convert.ToString(key.GetValue(String.Empty), CultureInfo.InvariantCulture)
                If String.IsNullOrWhiteSpace(command) Then Return Nothing

                Dim executable As String = Nothing
                ' For a quoted command, the text between the first and second quotes is the
                ' executable path. An unquoted command is cut at the first space.
                If command.StartsWith("""", StringComparison.Ordinal) Then
                    Dim quoteEnd = command.IndexOf(""""c, 1)
                    If quoteEnd > 1 Then executable = command.Substring(1, quoteEnd - 1)
                Else
                    Dim spaceIndex = command.IndexOf(" "c)
                    executable = If(spaceIndex > 0, command.Substring(0, spaceIndex), command)
                End If

                If executable IsNot Nothing AndAlso File.Exists(executable) Then
                    Return executable
                End If
            End Using
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Rejects null and any value containing a quote rather than escaping it, so one argument
    ''' cannot be split into several. The caller's try blocks turn the exception into a failure.
    ''' </summary>
    Private Function QuoteProcessArgument(value As String) As String
        If value Is Nothing OrElse value.IndexOf(""""c) >= 0 Then
            Throw New ArgumentException("Invalid process argument.")
        End If
        Return """" & value & """"
    End Function

    ''' <summary>
    ''' The extracted tree is accepted only if it contains no reparse points and has TelvaBex.exe at
    ''' its root; any I/O error rejects it.
    ''' </summary>
    Private Function ValidateExtractedUpdate(updateRoot As String) As Boolean
        Try
            If Not Directory.Exists(updateRoot) Then Return False
            For Each entry In Directory.GetFileSystemEntries(updateRoot, "*", SearchOption.AllDirectories)
                If (File.GetAttributes(entry) And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint Then
                    Return False
                End If
            Next
            Return File.Exists(Path.Combine(updateRoot, "TelvaBex.exe"))
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns null when the installer passes, otherwise a short code. Checks run from cheapest to
    ''' costliest: existence, a minimum size of 1,048,576 bytes, the first two bytes equal to 77 and
    ''' 90, the optional SHA-256, and the optional version.
    ''' </summary>
    Private Function ValidateDownloadedInstaller(pathValue As String) As String
        If Not File.Exists(pathValue) Then Return "MISSING"
        Dim info As New FileInfo(pathValue)
        If info.Length < 1048576L Then Return "TRUNCATED"

        Using stream = File.OpenRead(pathValue)
            If stream.ReadByte() <> 77 OrElse stream.ReadByte() <> 90 Then
                Return "NOT_EXECUTABLE"
            End If
        End Using

        If SilaClientUpdateChannel.IsSha256Text(ExpectedSha256) Then
            Dim actualHash As String
            Using stream = File.OpenRead(pathValue)
                Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                    ' BitConverter produces uppercase hex separated by dashes; the dashes are
                    ' removed and the comparison below ignores case.
                    actualHash = BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", String.Empty)
                End Using
            End Using
            If Not String.Equals(actualHash, ExpectedSha256, StringComparison.OrdinalIgnoreCase) Then
                Return "SHA256_MISMATCH"
            End If
        End If

        If ExpectedVersion IsNot Nothing Then
            Dim downloadedVersion As Version = Nothing
            Dim versionInfo = FileVersionInfo.GetVersionInfo(pathValue)
            Dim versionText As String = If(versionInfo.FileVersion, String.Empty).Trim()
            If Not Version.TryParse(versionText, downloadedVersion) Then Return "VERSION_UNREADABLE"
            ' A version equal to or newer than the announced one is accepted; only an older one is
            ' rejected.
            If downloadedVersion.CompareTo(ExpectedVersion) < 0 Then Return "OLDER_THAN_ANNOUNCED"
        End If

        Return Nothing
    End Function

    Private Sub Frm_Download_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' The installer/delta choice is fixed here. Only FallBackToInstaller changes the mode
            ' flags afterwards.
            _installerMode = IsSilaProduct()
            ProgressBarControl1.EditValue = 0
            AddHandler client.DownloadProgressChanged, AddressOf client_ProgressChanged
            AddHandler client.DownloadFileCompleted, AddressOf client_DownloadCompleted

            If _installerMode Then
                ' Offer values override the properties only when they pass the channel checks;
                ' invalid ones leave earlier values in place.
                If Offer IsNot Nothing AndAlso Offer.IsOffer Then
                    If Not String.IsNullOrWhiteSpace(Offer.SetupUrl) AndAlso SilaClientUpdateChannel.IsAllowedUrl(Offer.SetupUrl) Then
                        InstallerUri = Offer.SetupUrl
                    End If
                    If SilaClientUpdateChannel.IsSha256Text(Offer.SetupSha256) Then ExpectedSha256 = Offer.SetupSha256
                End If

                If CanUseDeltaMode() Then
                    _deltaMode = True
                    ' Delta staging blocks, so it runs on a background thread to keep the form
                    ' responsive. IsBackground stops the thread from keeping the process alive.
                    Dim worker As New Threading.Thread(AddressOf RunDeltaDownload) With {
                        .IsBackground = True,
                        .Name = "SilaDeltaUpdateDownload"
                    }
                    worker.Start()
                Else
                    StartInstallerDownload()
                End If
            Else
                DeleteDirectory(downloadPath)
                Directory.CreateDirectory(downloadPath)
                ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
                client.DownloadFileAsync(
                    New Uri("https://downloads.example/TelvaBex-Files.rar"),
                    Path.Combine(downloadPath, "TelvaBex-Files.rar"))
            End If
        Catch ex As Exception
            CompleteFailedDownload("DOWNLOAD_START_" & ex.GetType().Name.ToUpperInvariant())
        End Try
    End Sub

    ''' <summary>
    ''' Delta staging needs a real offer that does not demand a full setup and whose manifest URL is
    ''' allowed.
    ''' </summary>
    Private Function CanUseDeltaMode() As Boolean
        If Offer Is Nothing OrElse Not Offer.IsOffer Then Return False
        If Offer.RequiresFullSetup Then Return False
        If Not SilaClientUpdateChannel.IsAllowedUrl(Offer.ManifestUrl) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Every exit path closes the form, so this is the single place where pending downloads are
    ''' cancelled, the client is released and the application exits when an update is ready.
    ''' </summary>
    Private Sub Frm_Download_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If client.IsBusy Then client.CancelAsync()
        client.Dispose()
        If _updateReady Then Application.Exit()
    End Sub
End Class
