Namespace My
    Partial Friend Class MyApplication
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Runs before the Try blocks, so a failure here propagates out of Startup, while the
            ' Arabic text and JIT profile steps below swallow their own errors.
            SilaDevExpressRuntimeResolver.Install()
            Try
                SilaDevExpressArabicText.Install()
            Catch
            End Try
            Try
                Dim profileRoot As String = IO.Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                    "Velrato_Technology", "jit")
                IO.Directory.CreateDirectory(profileRoot)
                System.Runtime.ProfileOptimization.SetProfileRoot(profileRoot)
                ' Any argument starting with "--" selects the service profile, e.g. "--sync" gives
                ' service.jitprofile; no arguments gives desktop.jitprofile.
                Dim isServiceBoot As Boolean = e.CommandLine IsNot Nothing AndAlso
                    e.CommandLine.Any(Function(a) a IsNot Nothing AndAlso a.StartsWith("--", StringComparison.Ordinal))
                System.Runtime.ProfileOptimization.StartProfile(If(isServiceBoot, "service.jitprofile", "desktop.jitprofile"))
            Catch
            End Try

            Dim exitCode As Integer
            ' When the headless host takes the command line, its exit code becomes the process
            ' exit code and cancelling Startup keeps the desktop UI from opening.
            If SilaHeadlessCompanyHost.TryHandle(e.CommandLine, exitCode) Then
                Environment.ExitCode = exitCode
                e.Cancel = True
                Return
            End If

            ' Config repair runs only on desktop starts; a False result cancels startup.
            If Not StartupConfigRepair.CheckAndRepair() Then e.Cancel = True
        End Sub

        Private Sub MyApplication_UnhandledException(
            sender As Object,
            e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException

            ' A lost company link on the desktop shows a notice on the first open FrmMain, if any,
            ' and keeps running; headless runs fall through to crash handling.
            If TypeOf e.Exception.GetBaseException() Is SilaCompanyLinkLostException AndAlso
               Not SilaHeadlessCompanyHost.IsHeadless Then
                Dim mainForm = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
                If mainForm IsNot Nothing Then
                    mainForm.ShowCompanyLinkLostNotice()
                End If
                e.ExitApplication = False
                Return
            End If

            SilaWorkspacePerformanceTrace.WriteCrash(e.Exception)
            If SilaHeadlessCompanyHost.IsHeadless Then
                VelratoFailureDiagnostics.Capture(e.Exception, "Unhandled.Headless", "", Nothing)
            Else
                Try
                    FrmVelratoErrorDetails.ShowFailure(
                        "حدث خطأ غير متوقع. انسخ تفاصيل المشكلة وأرسلها إلى الدعم الفني.",
                        e.Exception, "Unhandled.Desktop", Nothing, "", "")
                    ' Reached only if the error dialog returned without throwing; otherwise the
                    ' application exits.
                    e.ExitApplication = False
                Catch
                End Try
            End If
        End Sub
    End Class
End Namespace
