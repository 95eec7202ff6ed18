' Runs the local web server's own update script against a manifest URL and turns the result into a
' service job outcome. Run checks the URL, the install folder and the tools script first. If
' already elevated it takes the direct path; otherwise it needs the helper script next to the
' application. The direct path runs PowerShell hidden, captures standard output, and maps the exit
' code to a message. The elevated path passes a fresh temp result file to the helper and succeeds
' only if a marker line appears there. Both paths wait at most 30 minutes, and every exception
' becomes a Failed outcome carrying only the exception type name.
Option Strict On
Option Explicit On

Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Runs the local VelratoWebServer's own updater so the operator's ASP.NET server can be
''' pushed to the latest version directly from a job command.
''' When TelvaBex already runs as administrator the update is started directly; otherwise
''' the bundled <c>Run-VelratoWebElevated.ps1</c> helper does the UAC-gated work in its own
''' window and reports <c>VELRATO_WEB_ELEVATED_OK webupdate</c> only after the web update
''' flow produced its own OK result.
''' </summary>
Friend NotInheritable Class VelratoWebServiceUpdateJob
    Private Const ElevatedScriptName As String = "Run-VelratoWebElevated.ps1"
    ''' <summary>
    ''' 1800000 ms is 30 minutes, the "half an hour" named in the timeout messages; it bounds both
    ''' the process wait and the output read.
    ''' </summary>
    Private Const DirectTimeoutMilliseconds As Integer = 1800000
    ''' <summary>
    ''' Result codes placed in SilaServiceJobOutcome.ResultCode by Ok and Failed.
    ''' </summary>
    Private Const ResultOk As Integer = 0
    Private Const ResultFailed As Integer = 1

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs the local VelratoWebServer update pipeline described by the service job payload.
    ''' </summary>
    Public Shared Function Run(manifestUrl As String) As SilaServiceJobOutcome
        Try
            ' The URL is checked before anything on disk is touched.
            If String.IsNullOrWhiteSpace(manifestUrl) OrElse Not SilaClientUpdateChannel.IsAllowedUrl(manifestUrl) Then
                Return Failed("رابط قائمة تحديث خادم الويب غير صالح.")
            End If

            Dim serverInstall = SilaWebLocalServer.Locate()
            If serverInstall Is Nothing OrElse String.IsNullOrWhiteSpace(serverInstall.InstallDir) Then
                Return Failed("خادم سيلا ويب غير مثبت على هذا الجهاز؛ لا شيء يُحدَّث.")
            End If

            ' The updater is expected at <InstallDir>\tools\Update-VelratoWebServer.ps1.
            Dim updateScript = Path.Combine(serverInstall.InstallDir, "tools", "Update-VelratoWebServer.ps1")
            If Not File.Exists(updateScript) Then
                Return Failed("أداة تحديث الخادم غير موجودة في مجلد الخادم؛ أعد تثبيت خادم سيلا ويب من ملف التثبيت الأحدث.")
            End If

            ' The helper path is resolved next to the running application but is needed only on
            ' the non-elevated branch.
            Dim elevatedScript = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ElevatedScriptName)
            If SilaWebLocalServer.IsElevated() Then
                Return RunDirect(updateScript, manifestUrl)
            End If

            If Not File.Exists(elevatedScript) Then
                Return Failed("ملف Run-VelratoWebElevated.ps1 غير موجود بجانب سيلا. ثبّت سيلا من ملف التثبيت الأحدث.")
            End If

            Return RunElevated(elevatedScript, manifestUrl)
        Catch ex As Exception
            Return Failed("تعذر تحديث خادم سيلا ويب: " & ex.GetType().Name)
        End Try
    End Function

    Private Shared Function RunDirect(updateScript As String, manifestUrl As String) As SilaServiceJobOutcome
        Try
            Dim arguments = "-NoProfile -ExecutionPolicy Bypass -File " & SilaWebLocalServer.Quote(updateScript) &
                " -ManifestUrl " & SilaWebLocalServer.Quote(manifestUrl)
            ' Only standard output is redirected, as UTF-8, with no window; standard error is left
            ' alone.
            Dim psi As New ProcessStartInfo(SilaWebLocalServer.PowerShellPath(), arguments) With {
                .UseShellExecute = False,
                .CreateNoWindow = True,
                .RedirectStandardOutput = True,
                .RedirectStandardError = False,
                .StandardOutputEncoding = Encoding.UTF8
            }

            Dim output = ""
            Using updateProcess = Process.Start(psi)
                If updateProcess Is Nothing Then Return Failed("تعذر بدء أداة تحديث الخادم.")

                Dim outputText As String = ""
                ' The output is read in the background, so the timeout below counts from the
                ' start. Reading while waiting stops a full output pipe from blocking the
                ' child. A failed read leaves the text empty.
                Dim readTask = updateProcess.StandardOutput.ReadToEndAsync()

                ' On timeout a kill is attempted, its failure is ignored, and the job fails with a
                ' pointer to the server logs.
                If Not updateProcess.WaitForExit(DirectTimeoutMilliseconds) Then
                    Try
                        updateProcess.Kill()
                    Catch
                    End Try
                    Return Failed("استغرقت أداة تحديث الخادم أكثر من نصف ساعة وأُوقفت؛ راجع سجلات الخادم في ProgramData\VelratoWeb\logs.")
                End If

                Try
                    ' The read task is waited on with the same bound, so a read that never
                    ' finishes leaves outputText empty instead of hanging.
                    If readTask.Wait(DirectTimeoutMilliseconds) Then outputText = readTask.Result
                Catch
                End Try

                ' Only the last VELRATO_WEB_UPDATE_ line is kept, to be appended to the outcome
                ' text.
                output = FindLastUpdateLine(outputText)

                If updateProcess.ExitCode = 0 Then
                    Return Ok("حُدّث خادم سيلا ويب المحلي. " & output)
                End If

                Return Failed(DescribeDirectFailure(updateProcess.ExitCode, output))
            End Using
        Catch ex As Exception
            Return Failed("تعذر تشغيل أداة تحديث الخادم: " & ex.GetType().Name)
        End Try
    End Function

    Private Shared Function RunElevated(elevatedScript As String, manifestUrl As String) As SilaServiceJobOutcome
        ' A GUID in "N" form (32 hex digits) gives each run its own result file, so concurrent
        ' jobs do not share one.
        Dim actionResultPath As String = Path.Combine(Path.GetTempPath(), "silaweb-update-" & Guid.NewGuid().ToString("N") & ".txt")
        Try
            ' The file is created empty, without a BOM, before launch. If the helper never writes
            ' the marker, the job fails even when the helper exits with 0.
            File.WriteAllText(actionResultPath, "", New UTF8Encoding(False))
            Dim actionArguments As String = "-NoProfile -ExecutionPolicy Bypass -File " &
                SilaWebLocalServer.Quote(elevatedScript) &
                " -ResultFile " & SilaWebLocalServer.Quote(actionResultPath) & " -UpdateManifestUrl " &
                SilaWebLocalServer.Quote(manifestUrl)
            ' The helper is held open with read sharing while it runs, so it cannot be replaced or
            ' deleted until the process ends.
            Using scriptLock = New FileStream(elevatedScript, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim actionInfo As ProcessStartInfo
                ' Elevation is checked again here; an elevated process launches PowerShell hidden
                ' instead of through the elevated start info.
                If SilaWebLocalServer.IsElevated() Then
                    actionInfo = New ProcessStartInfo(SilaWebLocalServer.PowerShellPath(), actionArguments) With {
                        .UseShellExecute = False,
                        .CreateNoWindow = True
                    }
                Else
                    actionInfo = SilaWebLocalServer.ElevatedStartInfo(SilaWebLocalServer.PowerShellPath(), actionArguments)
                End If
                Using actionProcess = SilaWebLocalServer.StartElevated(actionInfo)
                    If Not actionProcess.WaitForExit(DirectTimeoutMilliseconds) Then
                        Return Failed("استغرقت خطوة إذن المسؤول أكثر من نصف ساعة؛ أعد «تشغيل الآن» من «خدمات سيلا».")
                    End If

                    ' A non-zero exit fails before the result file is read.
                    If actionProcess.ExitCode <> 0 Then
                        Return Failed("لم تكتمل خطوة إذن المسؤول لتحديث الخادم (رمز " & actionProcess.ExitCode.ToString(CultureInfo.InvariantCulture) & "). راجع سجلات الخادم في ProgramData\VelratoWeb\logs.")
                    End If
                End Using
            End Using

            Dim resultText As String = ""
            Try
                resultText = File.ReadAllText(actionResultPath, Encoding.UTF8)
            Catch
            End Try

            ' Success needs the exact ordinal marker text from the helper; exit code 0 alone is
            ' not enough.
            If resultText.IndexOf("VELRATO_WEB_ELEVATED_OK webupdate", StringComparison.Ordinal) >= 0 Then
                Return Ok("حُدّث خادم سيلا ويب المحلي.")
            End If

            Return Failed("لم تكتمل خطوة تحديث الخادم؛ أعد «تشغيل الآن» من «خدمات سيلا» أو راجع سجلات الخادم في ProgramData\VelratoWeb\logs.")
        Catch ex As SilaWebUacDeclinedException
            Return Failed("أُلغي إذن المسؤول؛ أعد «تشغيل الآن» من «خدمات سيلا» ووافق على النافذة.")
        Catch ex As Exception
            Return Failed("تعذر تحديث الخادم بإذن مسؤول: " & ex.GetType().Name)
        Finally
            ' Runs on every path, including early returns and declined prompts, so the temp result
            ' file does not outlive the job.
            Try
                If File.Exists(actionResultPath) Then File.Delete(actionResultPath)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Splitting on both CR and LF with empty entries removed handles CRLF output. Example: "x",
    ''' "VELRATO_WEB_UPDATE_START", "  VELRATO_WEB_UPDATE_DONE 1.2" returns "VELRATO_WEB_UPDATE_DONE
    ''' 1.2". Null or unmatched output returns an empty string.
    ''' </summary>
    Private Shared Function FindLastUpdateLine(outputText As String) As String
        Dim lastLine As String = ""
        For Each line In (If(outputText, String.Empty)).Split(ControlChars.CrLf.ToCharArray(),
                StringSplitOptions.RemoveEmptyEntries)
            Dim cleanLine = line.Trim()
            If cleanLine.StartsWith("VELRATO_WEB_UPDATE_", StringComparison.Ordinal) Then
                lastLine = cleanLine
            End If
        Next

        Return lastLine
    End Function

    ''' <summary>
    ''' Exit code 10 means the update failed and the server was rolled back to its previous version.
    ''' 20 means a full server setup is needed, and 30 means the update stopped before changing
    ''' anything. Any other code is reported with its number.
    ''' </summary>
    Private Shared Function DescribeDirectFailure(exitCode As Integer, lastUpdateLine As String) As String
        Select Case exitCode
            Case 10
                Return "فشل التحديث ورُجِّع خادم سيلا ويب إلى إصداره السابق وهو يعمل به. " & lastUpdateLine
            Case 20
                Return "تحديث هذا الإصدار يحتاج ملف تثبيت خادم سيلا ويب الكامل (VelratoWebServer-Setup.exe). " & lastUpdateLine
            Case 30
                Return "توقف التحديث قبل تغيير أي شيء (شبكة أو بصمة غير مطابقة) ولم يتأثر الخادم. " & lastUpdateLine
            Case Else
                Return "تعذر تحديث خادم سيلا ويب (رمز " & exitCode.ToString(CultureInfo.InvariantCulture) & "). " & lastUpdateLine
        End Select
    End Function

    Private Shared Function Ok(text As String) As SilaServiceJobOutcome
        ' RowsAffected is set to Nothing explicitly, since this job touches no rows.
        Return New SilaServiceJobOutcome With {.Success = True, .ResultCode = ResultOk, .ResultText = text, .RowsAffected = Nothing}
    End Function

    Private Shared Function Failed(text As String) As SilaServiceJobOutcome
        Return New SilaServiceJobOutcome With {.Success = False, .ResultCode = ResultFailed, .ResultText = text}
    End Function
End Class
