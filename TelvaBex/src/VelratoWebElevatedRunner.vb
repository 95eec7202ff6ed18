' Runs one PowerShell script to carry out the steps of a VelratoWebElevatedPlan, elevated through
' a Windows prompt unless the process already is, and turns what the script reports into a
' SilaWebOneClickAnswer. Run builds the command line with BuildArguments, gives the script a fresh
' temporary result file, waits for it to exit, then reads the file back through ParseResult. Each
' step listed as done is logged to VelratoWebEvents, and the provisioning, TLS and tunnel steps
' are also marked locally. The first failed step, or else a nonzero exit code, turns the answer
' into a failure through Fail.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>يشغّل السكربت <c>Run-VelratoWebElevated.ps1</c> بصلاحية المسؤول مرة واحدة لتنفيذ الخطوات المطلوبة:
''' تثبيت الخادم وتشغيل خدماته وربط الشركة وإعداد الرابط الآمن والرابط الموحد.</summary>
Friend NotInheritable Class VelratoWebElevatedRunner

    Public Const ScriptName As String = "Run-VelratoWebElevated.ps1"

    ' يكتب السكربت سطراً بالبادئة الأولى لكل خطوة اكتملت، وبالثانية للخطوة التي فشلت.
    Public Const OkLine As String = "VELRATO_WEB_ELEVATED_OK"
    ''' <summary>
    ''' Both prefixes must stay identical to the alternatives in the pattern used by ParseResult, or
    ''' matching lines will be ignored.
    ''' </summary>
    Public Const FailedLine As String = "VELRATO_WEB_ELEVATED_FAILED"

    ''' <summary>
    ''' 30 × 60 × 1000 = 1,800,000 milliseconds, which is half an hour.
    ''' </summary>
    Private Const WaitMilliseconds As Integer = 30 * 60 * 1000

    ''' <summary>يحلّ محل مسار السكربت الافتراضي عند ضبطه.</summary>
    Friend Shared ScriptOverride As String

    ''' <summary>
    ''' Only shared members exist, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>مسار السكربت بجانب البرنامج، أو <see cref="ScriptOverride"/> عند ضبطه.</summary>
    Public Shared Function ScriptPath() As String
        ' An empty override counts as unset and falls back to the file beside the program.
        If Not String.IsNullOrEmpty(ScriptOverride) Then Return ScriptOverride
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ScriptName)
    End Function

    ''' <summary>يبني وسائط PowerShell لتشغيل السكربت وكتابة النتيجة في <paramref name="resultFile"/>،
    ''' مع وسائط الخطوات المطلوبة فقط.</summary>
    Public Shared Function BuildArguments(script As String, resultFile As String,
            setupPath As String, setupLog As String,
            startServices As Boolean, provision As SilaWebProvisionRequest,
            tlsHost As String, tunnelHost As String, tunnelTokenFile As String) As String
        ' The result file argument is always present; every later argument is added only when its
        ' step is requested.
        Dim args As New StringBuilder("-NoProfile -ExecutionPolicy Bypass -File " & SilaWebLocalServer.Quote(script) & " -ResultFile " & SilaWebLocalServer.Quote(resultFile))
        ' SetupLog is sent only together with SetupPath, so an empty setupPath drops both.
        If Not String.IsNullOrEmpty(setupPath) Then args.Append(" -SetupPath ").Append(SilaWebLocalServer.Quote(setupPath)).Append(" -SetupLog ").Append(SilaWebLocalServer.Quote(setupLog))
        If startServices Then args.Append(" -StartServices")
        ' The provisioning text is appended with no separator here, so it must carry its own
        ' leading space.
        If provision IsNot Nothing Then args.Append(provision.ScriptArguments())
        If Not String.IsNullOrWhiteSpace(tlsHost) Then args.Append(" -TlsHost ").Append(SilaWebLocalServer.Quote(tlsHost))
        If Not String.IsNullOrWhiteSpace(tunnelHost) Then args.Append(" -TunnelHost ").Append(SilaWebLocalServer.Quote(tunnelHost))
        ' Only the path of the token file goes on the command line, not the token itself.
        If Not String.IsNullOrWhiteSpace(tunnelTokenFile) Then args.Append(" -TunnelTokenFile ").Append(SilaWebLocalServer.Quote(tunnelTokenFile))
        Return args.ToString()
    End Function

    ''' <summary>يقرأ سطور النتيجة في <paramref name="text"/>؛ تُتجاهل السطور الأخرى من خرج PowerShell،
    ''' ولا تُحفظ إلا أول خطوة فاشلة.</summary>
    Public Shared Function ParseResult(text As String) As VelratoWebElevatedResult
        Dim result As New VelratoWebElevatedResult()
        ' Splitting on both CR and LF with empty entries removed handles CRLF output, and null
        ' text yields an empty result.
        For Each line In (If(text, "").Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))
            ' Step names must be lowercase letters only: "VELRATO_WEB_ELEVATED_OK tls" gives step
            ' "tls", while "… OK Tls" or "… OK tls2" is ignored.
            Dim match = Regex.Match(line.Trim(), "^(VELRATO_WEB_ELEVATED_OK|VELRATO_WEB_ELEVATED_FAILED)\s+([a-z]+)$")
            If Not match.Success Then Continue For
            If match.Groups(1).Value = OkLine Then
                ' Completed steps keep the script's order, and repeats are kept.
                result.OkSteps.Add(match.Groups(2).Value)
            ElseIf result.FailedStep = "" Then
                result.FailedStep = match.Groups(2).Value
            End If
        Next
        Return result
    End Function

    ''' <summary>ينفّذ خطوات <paramref name="plan"/> بصلاحية المسؤول، ويستعمل <paramref name="connectionString"/>
    ''' و<paramref name="companyName"/> لربط الشركة، ثم يسجّل ما اكتمل ويُرجع أول فشل إن وُجد.</summary>
    Public Shared Function Run(plan As VelratoWebElevatedPlan, prepared As VelratoWebServerPrepared,
            connectionString As String, companyName As String) As SilaWebOneClickAnswer
        ' The answer starts as success, so an empty or missing plan returns it without any prompt.
        Dim answer As New SilaWebOneClickAnswer With {.Ok = True}
        If plan Is Nothing OrElse plan.IsEmpty Then Return answer
        Dim script = ScriptPath()
        If Not File.Exists(script) Then Return Fail(answer, "ملف Run-VelratoWebElevated.ps1 غير موجود بجانب سيلا. ثبّت سيلا من ملف التثبيت الأحدث.", "")
        Dim resultFile = Path.Combine(Path.GetTempPath(), "silaweb-elevated-" & Guid.NewGuid().ToString("N") & ".txt")
        Dim provision As SilaWebProvisionRequest = Nothing
        Dim exitCode As Integer = -1
        Try
            ' Provisioning data is prepared inside the Try block so that Finally always discards
            ' it.
            If plan.ProvisionCompany Then provision = SilaWebLocalServer.PrepareProvision(connectionString, companyName)
            ' Installation runs only when a prepared installer exists, is Ok, and is not already
            ' current.
            Dim installNeeded = plan.InstallServer AndAlso prepared IsNot Nothing AndAlso prepared.Ok AndAlso Not prepared.Current
            Dim setupLog = If(installNeeded, VelratoWebServerDownloader.ResetSetupLog(), "")
            ' The result file exists and is empty before launch, so a script that writes nothing
            ' yields no steps.
            File.WriteAllText(resultFile, "", New UTF8Encoding(False))
            Dim args = BuildArguments(script, resultFile,
                                      If(installNeeded, prepared.SetupPath, ""), setupLog,
                                      plan.StartServer, provision,
                                      plan.TlsHost, plan.TunnelHost, plan.TunnelTokenFile)
            ' The script stays open with read-only sharing while the process runs, so no other
            ' process can write to it meanwhile.
            Using scriptStream = New FileStream(script, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' An already elevated process starts PowerShell directly and hidden; otherwise
                ' ElevatedStartInfo builds the start info that asks for permission.
                Dim startInfo As ProcessStartInfo = If(SilaWebLocalServer.IsElevated(), New ProcessStartInfo(SilaWebLocalServer.PowerShellPath(), args) With {.UseShellExecute = False, .CreateNoWindow = True}, SilaWebLocalServer.ElevatedStartInfo(SilaWebLocalServer.PowerShellPath(), args))
                Using process = SilaWebLocalServer.StartElevated(startInfo)
                    ' On timeout the result file is never read; Finally still deletes it.
                    If Not process.WaitForExit(WaitMilliseconds) Then Return Fail(answer, "استغرقت خطوة إذن المسؤول أكثر من نصف ساعة. اضغط «تحديث» بعد قليل، وإن لم يعمل سيلا ويب فاضغط «تشغيل سيلا ويب».", "")
                    exitCode = process.ExitCode
                End Using
            End Using
            ' A missing or unreadable file gives empty text, hence no completed and no failed
            ' steps.
            Dim result = ParseResult(ReadResult(resultFile))
            If result.OkSteps.Contains(VelratoWebElevatedPlan.StepInstall) AndAlso prepared IsNot Nothing Then
                ' A reported install is checked through InstallOutcome with code 0; if that fails,
                ' Run stops before recording the later steps.
                Dim installed = VelratoWebServerDownloader.InstallOutcome(0, prepared.Version)
                If Not installed.Ok Then Return Fail(answer, installed.Message, VelratoWebElevatedPlan.StepInstall)
                VelratoWebEvents.Add(installed.Message)
            End If
            If result.OkSteps.Contains(VelratoWebElevatedPlan.StepServices) Then VelratoWebEvents.Add("شُغّل خادم سيلا ويب.")
            If result.OkSteps.Contains(VelratoWebElevatedPlan.StepProvision) AndAlso provision IsNot Nothing Then
                Dim server = SilaWebLocalServer.Locate()
                ' When Locate returns Nothing, the marker is written with an empty server version.
                SilaWebProvisionMarker.WriteAfterSuccess(provision.Database, provision.DataSource, If(server Is Nothing, "", server.Version))
                VelratoWebEvents.Add("رُبطت الشركة بخادم سيلا ويب المحلي.")
            End If
            If result.OkSteps.Contains(VelratoWebElevatedPlan.StepTls) Then
                SilaWebSecureLink.MarkConfigured(plan.TlsHost)
                VelratoWebEvents.Add("أُعدّ الرابط الآمن على الخادم: " & plan.TlsHost)
            End If
            If result.OkSteps.Contains(VelratoWebElevatedPlan.StepTunnel) Then
                SilaWebSecureLink.MarkTunnelConfigured(plan.TunnelHost)
                VelratoWebEvents.Add("فُعّل الرابط الموحد داخل الشركة وخارجها: " & plan.TunnelHost)
            End If
            ' Completed steps are logged before the failure, so OK install, OK services, then
            ' FAILED tls logs two events and returns the TLS message with Code "tls".
            If result.FailedStep <> "" Then Return Fail(answer, StepFailure(result.FailedStep, prepared), result.FailedStep)
            ' Reached only when no step reported failure, for example exit code 1 with only OK
            ' lines.
            If exitCode <> 0 Then Return Fail(answer, "لم تكتمل خطوة إذن المسؤول (رمز " & exitCode.ToString(Globalization.CultureInfo.InvariantCulture) & "). راجع سجلات الخادم في ProgramData\VelratoWeb\logs، ثم اضغط «تشغيل سيلا ويب».", "")
            Return answer
        Catch ex As SilaWebUacDeclinedException
            ' The code "uac" lets callers tell a refused prompt from other failures.
            Return Fail(answer, "لم يُمنح إذن المسؤول، فلم يُنفَّذ شيء من هذه الخطوة. اضغط «تشغيل سيلا ويب» ووافق على طلب ويندوز.", "uac")
        Catch ex As InvalidOperationException
            Return Fail(answer, ex.Message, "")
        Catch ex As ArgumentException
            Return Fail(answer, ex.Message, "")
        Catch ex As IOException
            Return Fail(answer, ex.Message, "")
        Catch ex As UnauthorizedAccessException
            Return Fail(answer, ex.Message, "")
        Catch ex As ComponentModel.Win32Exception
            Return Fail(answer, ex.Message, "")
        Finally
            SilaWebLocalServer.DiscardProvision(provision)
            SilaWebSecureLink.DiscardTunnelTokenFile(plan.TunnelTokenFile)
            ' Delete errors are swallowed so that cleanup never replaces the answer already
            ' chosen.
            Try
                If File.Exists(resultFile) Then File.Delete(resultFile)
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string when the file cannot be read, which ParseResult treats as no steps.
    ''' </summary>
    Private Shared Function ReadResult(resultFile As String) As String
        Try
            Return File.ReadAllText(resultFile, Encoding.UTF8)
        Catch ex As IOException
            Return ""
        Catch ex As UnauthorizedAccessException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Changes and returns the same answer object, marks it as needing the user, and logs the
    ''' message.
    ''' </summary>
    Private Shared Function Fail(answer As SilaWebOneClickAnswer, message As String, stepName As String) As SilaWebOneClickAnswer
        answer.Ok = False
        answer.Message = message
        answer.Code = stepName
        answer.NeedsUser = True
        VelratoWebEvents.Add(message)
        Return answer
    End Function

    ''' <summary>
    ''' Turns a failed step name into a user message; install failures go through InstallOutcome
    ''' with code 1, and unknown names get the generic text.
    ''' </summary>
    Private Shared Function StepFailure(stepName As String, prepared As VelratoWebServerPrepared) As String
        Select Case stepName
            Case VelratoWebElevatedPlan.StepInstall
                Return VelratoWebServerDownloader.InstallOutcome(1, If(prepared Is Nothing, "", prepared.Version)).Message
            Case VelratoWebElevatedPlan.StepServices
                Return "تعذر تشغيل خدمتي خادم سيلا ويب. راجع سجلات الخادم في ProgramData\VelratoWeb\logs، ثم اضغط «تشغيل سيلا ويب»."
            Case VelratoWebElevatedPlan.StepProvision
                Return "لم يكتمل ربط الشركة بالخادم المحلي. تأكد أن الخادم يعمل ثم اضغط «تشغيل سيلا ويب»، أو راجع سجلات الخادم في ProgramData\VelratoWeb\logs."
            Case VelratoWebElevatedPlan.StepTls
                Return "سيلا ويب يعمل على رابط الشبكة، لكن لم يكتمل إعداد الرابط الآمن على الخادم. راجع سجلات الخادم في ProgramData\VelratoWeb\logs، ثم اضغط «تشغيل سيلا ويب»."
            Case VelratoWebElevatedPlan.StepTunnel
                Return "سيلا ويب يعمل برابط الشبكة والرابط الآمن، لكن لم يكتمل تفعيل الرابط الموحد على الخادم. اضغط «تشغيل سيلا ويب» مرة أخرى، أو راجع سجلات الخادم في ProgramData\VelratoWeb\logs."
            Case Else
                Return "لم تكتمل خطوة إذن المسؤول. اضغط «تشغيل سيلا ويب»."
        End Select
    End Function

End Class
