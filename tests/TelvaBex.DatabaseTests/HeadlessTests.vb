Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports TelvaBex
Imports Xunit

' The headless company host (--sila-service-company) on a company made from the template, with the service's
' connection file written as the program writes it.
Public Class HeadlessTests
    <Fact>
    Public Sub ServiceCompany_EndsAtTheLicenceCheck_WorkersRunBehindIt()
        Dim database = SignedInCompany.Ensure()
        Dim root = IO.Path.Combine(IO.Path.GetTempPath(), "headless-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", root)
        Dim port = Environment.GetEnvironmentVariable("SQLSERVER_PORT")
        Call New VelratoServiceConnectionConfig With {.ServerName = "127.0.0.1", .AccessPort = If(port, ""), .UserName = "sa", .Password = "Telva.Local1", .RegistryDatabase = "A_TelvaBex"}.Save()
        Dim host = GetType(FrmLogin).Assembly.GetType("TelvaBex.SilaHeadlessCompanyHost", True)
        ' The host takes the service's connection into the program's settings (its server without the port); they are put back after.
        Dim settings = ConnectionSettings()
        Dim saved = settings.PropertyValues.Cast(Of Configuration.SettingsPropertyValue)().ToDictionary(Function(p) p.Name, Function(p) p.PropertyValue)
        Dim modulePort = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("AccessPort")
        Dim ports = {modulePort.GetValue(Nothing)}
        Dim args As Object() = {New ReadOnlyCollection(Of String)({"--sila-service-company", database}), 0}
        Dim context = Threading.SynchronizationContext.Current
        Assert.True(CBool(host.GetMethod("TryHandle").Invoke(Nothing, args)))
        ' The host leaves its message loop's context on the thread: put back, so the later tests' awaits go on.
        Threading.SynchronizationContext.SetSynchronizationContext(context)
        Dim log = IO.File.ReadAllText(IO.Directory.GetFiles(IO.Path.Combine(root, "logs"), "company-*").Single())
        Assert.True(3 = CInt(args(1)), log)
        ' Behind the licence check: the company's workers start as the host starts them, and stop.
        Dim status As String
        Using SilaExecutionUserContext.BeginCompanyServiceScope()
            SilaRuntimeServiceCoordinator.StartCompanyScope()
            Threading.Thread.Sleep(15000)
            status = SilaResidentServiceHost.StatusText()
            host.GetMethod("StopCompany", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
        End Using
        ' The desktop's screens of the later tests in this process show their messages again.
        host.GetField("_isHeadless", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
        For Each value In saved : settings(value.Key) = value.Value : Next
        settings.Save() : modulePort.SetValue(Nothing, ports(0))
        Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", Nothing)
        Assert.Contains("خدمات الجهاز الرئيسي تعمل لهذه الشركة", status)
        Assert.EndsWith("STATE متوقفة", IO.File.ReadAllText(IO.Directory.GetFiles(IO.Path.Combine(root, "logs"), "company-*").Single()).TrimEnd())
    End Sub

    <Fact>
    Public Sub ScheduledBackup_RestoresAsAnotherCompany()
        Dim database = SignedInCompany.Ensure()
        Dim port = Environment.GetEnvironmentVariable("SQLSERVER_PORT")
        Dim master = "Data Source=127.0.0.1" & If(port Is Nothing, "", "," & port) & ";User ID=sa;Password=Telva.Local1;Initial Catalog=" & database
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "headless-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        ' Behind the licence (the service backs up only a company whose licence it has seen): the daily copy as due.
        Dim schedule = Service.VelratoScheduledBackupRunner.ReadSchedule(master)
        Dim result = Service.VelratoScheduledBackupRunner.Run(master, database, folder, schedule, Service.VelratoBackupKind.Daily, Date.Now)
        Assert.True(result.Succeeded, result.State)
        Dim copy = database & "R"
        VelratoPortableRestoreService.Restore(master, result.FilePath, copy, "Restored", False, "A_TelvaBex")
        Using connection As New SqlClient.SqlConnection(New SqlClient.SqlConnectionStringBuilder(master) With {.InitialCatalog = copy}.ConnectionString)
            connection.Open()
            Assert.Equal(1, CInt(New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblUser WHERE UserNo=1", connection).ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceJobs_RunOnTheCompany()
        Dim database = SignedInCompany.Ensure()
        Dim port = Environment.GetEnvironmentVariable("SQLSERVER_PORT")
        Dim company = "Data Source=127.0.0.1" & If(port Is Nothing, "", "," & port) & ";User ID=sa;Password=Telva.Local1;Initial Catalog=" & database
        Dim item As Long
        Using connection As New SqlClient.SqlConnection(company)
            connection.Open()
            item = CLng(New SqlClient.SqlCommand("INSERT dbo.TblItem (Del) OUTPUT inserted.ItemID VALUES (0)", connection).ExecuteScalar())
        End Using
        ' Each job as the service's job worker hands it on (no AI provider, no update list here: their own paths).
        For Each line In {"stock.rebuild.all||True", "stock.rebuild.item|item:" & item & "|True", "item.cost.refresh|item:" & item & "|True", "stock.cost.backdated|doc:1:1|True", "reminders.sync||True", "ai.daily_briefing||True", "ai.schedules||True", "webserver.update||False"}
            Dim parts = line.Split("|"c)
            Dim outcome = SilaServiceJobExecutors.Execute(New VelratoServiceJob With {.Kind = parts(0), .ScopeKey = parts(1)}, company)
            Assert.True(CBool(parts(2)) = outcome.Success, parts(0) & ": " & outcome.ResultText)
        Next
    End Sub

    <Fact>
    Public Sub Supervisor_ClaimsTheCompanyAndRunsItsHost()
        Dim database = SignedInCompany.Ensure()
        Dim root = IO.Path.Combine(IO.Path.GetTempPath(), "supervisor-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", root)
        Try
            Call New VelratoServiceConnectionConfig With {.ServerName = "127.0.0.1", .AccessPort = If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), ""), .UserName = "sa", .Password = "Telva.Local1", .RegistryDatabase = "A_TelvaBex", .DefaultCompany = database}.Save()
            ' As `--console --once` runs it, from the folder that holds TelvaBex.exe: one tick, then stop.
            Dim supervisor = Activator.CreateInstance(GetType(Service.VelratoScheduledBackupRunner).Assembly.GetType("TelvaBex.Service.VelratoServiceSupervisor", True), IO.Path.GetDirectoryName(GetType(FrmLogin).Assembly.Location))
            supervisor.GetType().GetMethod("RunOnce").Invoke(supervisor, {True})
            Dim status = IO.File.ReadAllText(Service.VelratoServicePaths.SupervisorStatusFile)
            supervisor.GetType().GetMethod("Stop").Invoke(supervisor, Nothing)
            Assert.Contains(database & " [رئيسي، يعمل]", status)
        Finally
            Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MainDeviceHeartbeat_KeepsTheRoleWhenAnotherMachinesOldTakeoverRequestWasNeverClaimed()
        Dim database = SignedInCompany.Ensure()
        Dim port = Environment.GetEnvironmentVariable("SQLSERVER_PORT")
        Dim company = "Data Source=127.0.0.1" & If(port Is Nothing, "", "," & port) & ";User ID=sa;Password=Telva.Local1;Initial Catalog=" & database
        Dim fingerprint = SilaMainDeviceIdentity.Fingerprint
        ' This machine holds the main device role as the service.
        Assert.True(SilaMainDeviceClaimRepository.TryClaim(company, fingerprint, Environment.MachineName, "service", "1.0"))
        Using connection As New SqlClient.SqlConnection(company)
            connection.Open()
            ' Another machine asked to take the role over ten minutes ago, then stopped before claiming it.
            Call New SqlClient.SqlCommand("UPDATE dbo.TblMainDeviceClaim SET TakeoverRequestedBy=N'another-machine', TakeoverRequestedUtc=DATEADD(minute,-10,SYSUTCDATETIME()) WHERE Id=1", connection).ExecuteNonQuery()
            Try
                ' The request's reservation is long over: the holder's heartbeat renews its lease instead of yielding.
                Assert.Equal(SilaMainDeviceHeartbeatResult.Renewed, SilaMainDeviceClaimRepository.Heartbeat(company, fingerprint, "service"))
            Finally
                ' The request taken away and the lease ended, so the later tests claim as before.
                Call New SqlClient.SqlCommand("UPDATE dbo.TblMainDeviceClaim SET TakeoverRequestedBy=NULL, TakeoverRequestedUtc=NULL, LeaseUntilUtc=DATEADD(second,-1,SYSUTCDATETIME()) WHERE Id=1", connection).ExecuteNonQuery()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub UninstallService_EndsInTheInstallersFailureWhereNoServiceManagerIs()
        Dim root = IO.Path.Combine(IO.Path.GetTempPath(), "installer-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", root)
        Try
            ' As `TelvaBex.exe --uninstall-service` runs it: the service list can't be read here, the installer logs and exits 6.
            Dim args As Object() = {New ReadOnlyCollection(Of String)({"--uninstall-service"}), 0}
            Assert.True(CBool(GetType(FrmLogin).Assembly.GetType("TelvaBex.SilaHeadlessCompanyHost", True).GetMethod("TryHandle").Invoke(Nothing, args)))
            Assert.Equal(6, CInt(args(1)))
            Assert.Contains("UNINSTALL_FAILED", IO.File.ReadAllText(IO.Path.Combine(root, "logs", "installer.log")))
            Assert.StartsWith("تعذر إكمال العملية", VelratoServiceInstaller.ResultCaption(6))
        Finally
            Environment.SetEnvironmentVariable("VELRATO_SERVICE_ROOT", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub CashierAgent_AnswersItsStatusAndEndsAPairingAtTheUnreachableWebServer()
        Dim root = IO.Path.Combine(IO.Path.GetTempPath(), "cashier-" & Guid.NewGuid().ToString("N"))
        ' `TelvaBex.exe --cashier-agent` in a folder of its own (--cashier-agent-test-root: no tray), stopped after.
        ' A port still held by a run just before is retried by the agent after a minute.
        Using agent = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TelvaBex.exe") & """ --cashier-agent --cashier-agent-test-root """ & root & """") With {.UseShellExecute = False})
            Try
                Dim log = IO.Path.Combine(root, "agent.log"), until = Now.AddSeconds(90)
                While Not (IO.File.Exists(log) AndAlso IO.File.ReadAllText(log).Contains("LISTEN")) AndAlso Now < until : Threading.Thread.Sleep(200) : End While
                Using web As New Net.Http.HttpClient()
                    Assert.Contains("""paired"":false", web.GetStringAsync("http://127.0.0.1:9471/v1/status").Result)
                    ' The web page pairs it with a code; the Sila Web server it names (this machine, nothing answers) can't be reached.
                    Dim pair = "{""origin"":""http://127.0.0.1:9"",""apiBase"":""http://127.0.0.1:9/api"",""code"":""123456"",""deviceKey"":""" & Guid.NewGuid().ToString() & """}"
                    Dim answer = web.PostAsync("http://127.0.0.1:9471/v1/pair", New Net.Http.StringContent(pair)).Result
                    Assert.Equal(502, CInt(answer.StatusCode))
                    Assert.Contains("تعذر الوصول إلى خادم سيلا ويب", answer.Content.ReadAsStringAsync().Result)
                End Using
            Finally
                agent.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CashierAgent_InstallRunsItAtLogonAndStartsItUninstallRemovesBoth()
        ' `TelvaBex.exe --cashier-agent-install` / `--cashier-agent-uninstall` for a user of their own (home folder, registry).
        Dim home = IO.Path.Combine(IO.Path.GetTempPath(), "cashier-user-" & Guid.NewGuid().ToString("N"))
        Dim exe = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TelvaBex.exe")
        Dim run = Function(flag As String)
                      Dim start As New ProcessStartInfo("mono", """" & exe & """ " & flag) With {.UseShellExecute = False}
                      start.EnvironmentVariables("HOME") = home : start.EnvironmentVariables("XDG_DATA_HOME") = IO.Path.Combine(home, "data")
                      Using p = Process.Start(start) : p.WaitForExit() : Return p.ExitCode : End Using
                  End Function
        Dim runKey = IO.Path.Combine(home, ".mono", "registry", "CurrentUser", "software", "microsoft", "windows", "currentversion", "run", "values.xml")
        Dim log = IO.Path.Combine(home, "data", "VelratoTechnology", "TelvaBex", "CashierAgent", "agent.log")
        Assert.Equal(0, run("--cashier-agent-install"))
        Assert.Contains("&quot;" & exe & "&quot; --cashier-agent<", IO.File.ReadAllText(runKey))
        ' The agent it started writes its start line with its process number.
        Dim until = Now.AddSeconds(90)
        While Not (IO.File.Exists(log) AndAlso IO.File.ReadAllText(log).Contains("START pid=")) AndAlso Now < until : Threading.Thread.Sleep(200) : End While
        Dim pid = CInt(Text.RegularExpressions.Regex.Match(IO.File.ReadAllText(log), "START pid=(\d+)").Groups(1).Value)
        Try
            Assert.Equal(0, run("--cashier-agent-uninstall"))
            Assert.DoesNotContain("VelratoCashierAgent", IO.File.ReadAllText(runKey))
            Assert.False(IO.File.Exists(log))
        Finally
            Using agent = Process.GetProcessById(pid) : agent.Kill() : agent.WaitForExit() : End Using
            IO.Directory.Delete(home, True)
        End Try
    End Sub

    <Fact>
    Public Sub MainServerStartup_OpensTheDefaultCompanyAtItsLicenceCheck()
        Dim database = SignedInCompany.Ensure()
        Dim settings = ConnectionSettings()
        Dim saved = settings.PropertyValues.Cast(Of Configuration.SettingsPropertyValue)().ToDictionary(Function(p) p.Name, Function(p) p.PropertyValue)
        Dim policy = GetType(FrmChoseCombany).GetField("ResidentStartup", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Dim started = policy.GetValue(Nothing), context = Threading.SynchronizationContext.Current
        Dim busy = GetType(FrmMain).Assembly.GetType("TelvaBex.VelratoStartupCoordinator", True).GetField("_isBusy", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Const Defaults = "Software\TelvaBex\ResidentMainDevice"
        Dim keptDefaults = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Defaults).GetSubKeyNames()
        Try
            settings("IsMainServer") = True
            ' On the main server the company screen's default button saves the focused company for this device.
            Using chooser As New FrmChoseCombany()
                Noting(chooser, AddressOf chooser.Show)
                Field(chooser, "SidebarTools").Visible = True
                Dim view = CType(Member(chooser, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                view.FocusedRowHandle = view.LocateByValue("databasename", database)
                CType(Member(chooser, "BtnResidentDefault"), Button).PerformClick()
                Assert.Equal("تم حفظ الشركة المحددة للتشغيل التلقائي على هذا الجهاز.", Field(chooser, "ResidentStartupStatus").Text)
            End Using
            ' Started with --main-server-startup: the screen's policy as the switch sets it, its minute's wait over.
            policy.SetValue(Nothing, New SilaResidentStartupPolicy(True, True, Date.UtcNow.AddMinutes(-1)))
            Dim hidden = False, seen As New List(Of String)
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            Using chooser As New FrmChoseCombany(), answering As New Timer With {.Interval = 100}
                AddHandler chooser.VisibleChanged, Sub() hidden = hidden OrElse Not chooser.Visible
                AddHandler answering.Tick, Sub()
                                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Modal).ToList() : seen.Add(f.Text) : f.Close() : Next
                                           End Sub
                answering.Start()
                chooser.Show()
                Dim until = Now.AddSeconds(60)
                While Not (hidden AndAlso seen.Count > 0 AndAlso Not CBool(busy.GetValue(Nothing))) AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
                ' It opened the default company (hiding the company screen) once, and the licence check refused it (the activation screen).
                Assert.True(hidden, String.Join(" | ", seen) & " / " & Field(chooser, "ResidentStartupStatus").Text)
                Assert.Contains(seen, Function(t) t.EndsWith("التفعيل"))
                Assert.False(CType(policy.GetValue(Nothing), SilaResidentStartupPolicy).Pending)
            End Using
        Finally
            ' The main window that the open showed (and hid again) goes too.
            For Each f In Application.OpenForms.Cast(Of Form)().Except(before).ToList() : f.Dispose() : Next
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            policy.SetValue(Nothing, started)
            For Each value In saved : settings(value.Key) = value.Value : Next
            ' The device's default saved by the test goes; defaults saved before stay.
            For Each made In Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Defaults).GetSubKeyNames().Except(keptDefaults)
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Defaults & "\" & made)
            Next
        End Try
    End Sub
End Class
