' Manages the local web server on this machine. Locate reads the install from server.ini, or takes
' TestInstall instead, and every other operation starts from it. ReadStatus combines the state of
' the two Windows services with a loopback health probe and a LAN address. StartServer and
' StopServer run one elevated PowerShell command. ProvisionCompany first checks that the install's
' script exists. It then has PrepareProvision write a random password to a user-only temp file,
' runs the script elevated, and in a Finally has DiscardProvision overwrite and delete that file
' whatever the outcome.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Security.Principal
Imports System.ServiceProcess
Imports Newtonsoft.Json.Linq

''' <summary>
''' The local web server on this machine: where it is installed (remembered in
''' %ProgramData%\SilaWeb\server.ini: InstallDir, Port, Version), whether its two services run,
''' whether it answers on http://127.0.0.1:&lt;Port&gt;/api/v1/health/, and the elevated PowerShell
''' steps that start, stop and link a company to it. The health read only ever goes to this machine.
''' </summary>
Friend NotInheritable Class SilaWebLocalServer
    ''' <summary>
    ''' The start command lists the API before the app, and the stop command lists them in reverse
    ''' order.
    ''' </summary>
    Private Const ApiService As String = "SilaWebApi"
    Private Const AppService As String = "SilaWebApp"
    Private Const ProvisionScript As String = "tools\Provision-SilaWebCompany.ps1"
    ''' <summary>
    ''' Linking a company is given three minutes, while service commands get 60 seconds.
    ''' </summary>
    Private Const ProvisionWaitMilliseconds As Integer = 180000

    ''' <summary>An install that tests put in place of the remembered one.</summary>
    Friend Shared Property TestInstall As SilaWebServerInstall

    ''' <summary>
    ''' The class has only shared members, so this constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared Function SettingsFile() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "SilaWeb", "server.ini")
    End Function

    ''' <summary>The remembered install, or Nothing when the server is not installed here.</summary>
    Public Shared Function Locate() As SilaWebServerInstall
        ' When TestInstall is set it replaces the file for every caller, including ReadHealth,
        ' RunServiceCommand and ProvisionCompany.
        If TestInstall IsNot Nothing Then Return TestInstall
        Dim file = SettingsFile()
        If Not IO.File.Exists(file) Then Return Nothing
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each line In IO.File.ReadAllLines(file)
            Dim cut = line.IndexOf("="c)
            ' Only key=value lines count. Lines with no '=', lines starting with '=' (such as
            ' section headers) and lines starting with ';' are skipped. Keys ignore case, and a
            ' later duplicate key overwrites an earlier one.
            If cut > 0 AndAlso Not line.TrimStart().StartsWith(";", StringComparison.Ordinal) Then values(line.Substring(0, cut).Trim()) = line.Substring(cut + 1).Trim()
        Next
        Dim dir As String = Nothing
        ' A missing InstallDir key, or a directory that no longer exists, counts as not installed.
        If Not values.TryGetValue("InstallDir", dir) OrElse Not Directory.Exists(dir) Then Return Nothing
        Dim install As New SilaWebServerInstall With {.InstallDir = dir}
        Dim port As Integer
        Dim text As String = Nothing
        ' The port is kept only when it parses and lies between 1 and 65535; otherwise
        ' install.Port stays as the new object set it.
        If values.TryGetValue("Port", text) AndAlso Integer.TryParse(text, port) AndAlso port > 0 AndAlso port < 65536 Then install.Port = port
        If values.TryGetValue("Version", text) Then install.Version = text
        Return install
    End Function

    Public Shared Function ReadStatus() As SilaWebLocalServerStatus
        Dim install = Locate()
        Dim status As New SilaWebLocalServerStatus With {.Install = install}
        ' When the server is not installed, the status carries only a Nothing Install, and the
        ' service and health flags are left unset.
        If install Is Nothing Then Return status
        status.ApiRunning = ServiceRunning(ApiService)
        status.AppRunning = ServiceRunning(AppService)
        Dim health = ReadHealth()
        ' Healthy needs both an answer and "ok" being true.
        status.Healthy = health IsNot Nothing AndAlso health.Ok
        status.LanUrl = LanUrl(install)
        Return status
    End Function

    Private Shared Function ServiceRunning(name As String) As Boolean
        Try
            ' Such a failure means the service cannot be queried, typically because it is not
            ' installed. It reads as not running, and other exception types still propagate.
            Using controller As New ServiceController(name)
                Return controller.Status = ServiceControllerStatus.Running
            End Using
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is PlatformNotSupportedException OrElse TypeOf ex Is ComponentModel.Win32Exception
            Return False
        End Try
    End Function

    ''' <summary>The server's own health answer, read on this machine; Nothing when it does not answer.</summary>
    Public Shared Function ReadHealth() As SilaWebServerHealth
        Dim install = Locate()
        If install Is Nothing Then Return Nothing
        Try
            ' The probe goes only to the loopback address, on the port taken from server.ini.
            Dim request = CType(WebRequest.Create("http://127.0.0.1:" & install.Port.ToString(Globalization.CultureInfo.InvariantCulture) & "/api/v1/health/"), HttpWebRequest)
            request.Timeout = 5000
            ' Clearing Proxy keeps a configured system proxy from intercepting a request to
            ' 127.0.0.1.
            request.Proxy = Nothing
            Dim body As String
            Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                body = reader.ReadToEnd()
            End Using
            Return ParseHealth(body)
        Catch ex As WebException
            ' An HTTP error status such as 503 still carries a body, which may describe a failing
            ' database, so it is parsed too. A refused connection or a timeout has no response and
            ' yields Nothing.
            Dim answered = TryCast(ex.Response, HttpWebResponse)
            If answered Is Nothing Then Return Nothing
            Using reader As New StreamReader(answered.GetResponseStream())
                Return ParseHealth(reader.ReadToEnd())
            End Using
        End Try
    End Function

    Private Shared Function ParseHealth(body As String) As SilaWebServerHealth
        ' ApiRunning is true because something answered at all. A body that is not a JSON object,
        ' or has no "ok", leaves Ok false.
        Dim health As New SilaWebServerHealth With {.ApiRunning = True}
        Try
            Dim json = JObject.Parse(body)
            health.Ok = json.Value(Of Boolean?)("ok").GetValueOrDefault()
            Dim db = TryCast(json("db"), JObject)
            If db IsNot Nothing Then
                health.DbCode = If(db.Value(Of String)("code"), "")
                health.DbSqlstate = If(db.Value(Of String)("sqlstate"), "")
                health.DbNative = db.Value(Of Integer?)("native")
            End If
        Catch ex As Newtonsoft.Json.JsonException
            health.Ok = False
        End Try
        Return health
    End Function

    Public Shared Function StartServer(connectionString As String) As String
        Return RunServiceCommand("Start-Service -Name " & ApiService & "," & AppService, "بدأ خادم سيلا ويب المحلي.")
    End Function

    Public Shared Function StopServer() As String
        Return RunServiceCommand("Stop-Service -Name " & AppService & "," & ApiService, "أُوقف خادم سيلا ويب المحلي.")
    End Function

    Private Shared Function RunServiceCommand(command As String, doneText As String) As String
        If Locate() Is Nothing Then Return "خادم سيلا ويب غير مثبت على هذا الجهاز."
        ' The whole command is quoted as one argument to -Command.
        Using process = StartElevated(ElevatedStartInfo(PowerShellPath(), "-NoProfile -ExecutionPolicy Bypass -Command " & Quote(command)))
            If process Is Nothing Then Return "لم يبدأ الأمر."
            ' On timeout the process is left running. Using only releases its handle.
            If Not process.WaitForExit(60000) Then Return "استغرق الأمر أكثر من الوقت المتوقع."
            Return If(process.ExitCode = 0, doneText, "تعذر تنفيذ الأمر (رمز " & process.ExitCode.ToString(Globalization.CultureInfo.InvariantCulture) & ").")
        End Using
    End Function

    ''' <summary>What the provision script needs to link a company: its database and a one-time password file.</summary>
    Public Shared Function PrepareProvision(connectionString As String, companyName As String) As SilaWebProvisionRequest
        ' A DataSource of "srv\SQL,1433" gives host "srv\SQL" and port 1433. Without a comma, or
        ' with a port that does not parse, the port stays 0.
        Dim builder As New SqlClient.SqlConnectionStringBuilder(connectionString)
        Dim host = builder.DataSource
        Dim port = 0
        Dim comma = host.IndexOf(","c)
        If comma > 0 Then
            Integer.TryParse(host.Substring(comma + 1).Trim(), port)
            host = host.Substring(0, comma).Trim()
        End If
        ' 24 random bytes encode to exactly 32 Base64 characters, with no padding.
        Dim passwordBytes(23) As Byte
        Using random = System.Security.Cryptography.RandomNumberGenerator.Create()
            random.GetBytes(passwordBytes)
        End Using
        Dim passwordFile = Path.Combine(Path.GetTempPath(), "silaweb-" & Guid.NewGuid().ToString("N") & ".txt")
        WritePrivateFile(passwordFile, Convert.ToBase64String(passwordBytes))
        ' DbUser comes from the database name in lower case, so a database named "Sales" gives
        ' "sila_web_sales".
        Return New SilaWebProvisionRequest With {
            .Database = builder.InitialCatalog, .DataSource = builder.DataSource, .Name = If(companyName, ""),
            .DbHost = host, .DbPort = port, .DbUser = "sila_web_" & builder.InitialCatalog.ToLowerInvariant(), .PasswordFile = passwordFile}
    End Function

    Public Shared Sub DiscardProvision(provision As SilaWebProvisionRequest)
        ' A Nothing request, or one with a blank path, does nothing.
        If provision IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(provision.PasswordFile) Then DeletePrivateFile(provision.PasswordFile)
    End Sub

    ''' <summary>Links a company's database to the local server through the install's provision script.</summary>
    Public Shared Function ProvisionCompany(connectionString As String, companyName As String) As SilaWebProvisionResult
        Dim install = Locate()
        If install Is Nothing Then Return New SilaWebProvisionResult(False, "خادم سيلا ويب غير مثبت على هذا الجهاز.", "WEB_NOT_INSTALLED")
        Dim script = Path.Combine(install.InstallDir, ProvisionScript)
        If Not File.Exists(script) Then Return New SilaWebProvisionResult(False, "هذا الإصدار من خادم سيلا ويب لا يربط الشركات؛ حدّثه.", "WEB_SCRIPT_MISSING")
        ' The password file is created only after both early returns, so those returns leave no
        ' file behind.
        Dim provision = PrepareProvision(connectionString, companyName)
        Try
            Using process = StartElevated(ElevatedStartInfo(PowerShellPath(), "-NoProfile -ExecutionPolicy Bypass -File " & Quote(script) & provision.ScriptArguments()))
                If process Is Nothing Then Return New SilaWebProvisionResult(False, "لم يبدأ ربط الشركة.", "WEB_PROVISION_NOT_STARTED")
                If Not process.WaitForExit(ProvisionWaitMilliseconds) Then Return New SilaWebProvisionResult(False, "استغرق ربط الشركة أكثر من الوقت المتوقع.", "WEB_PROVISION_TIMEOUT")
                If process.ExitCode <> 0 Then Return New SilaWebProvisionResult(False, "تعذر ربط الشركة بخادم سيلا ويب (رمز " & process.ExitCode.ToString(Globalization.CultureInfo.InvariantCulture) & ").", "WEB_PROVISION_FAILED")
            End Using
        Catch ex As ComponentModel.Win32Exception
            ' Process.Start raises Win32Exception when the user declines the elevation prompt.
            Return New SilaWebProvisionResult(False, "أُلغي إذن المسؤول؛ لم تُربط الشركة.", "WEB_ELEVATION_DECLINED")
        Finally
            ' The Finally removes the password file on every exit after PrepareProvision,
            ' successful or failed.
            DiscardProvision(provision)
        End Try
        Return New SilaWebProvisionResult(True, "رُبطت الشركة بخادم سيلا ويب المحلي.")
    End Function

    Public Shared Function IsElevated() As Boolean
        Try
            Using identity = WindowsIdentity.GetCurrent()
                ' Under UAC this is true only when the process token is actually elevated.
                Return New WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator)
            End Using
        Catch ex As Exception When TypeOf ex Is PlatformNotSupportedException OrElse TypeOf ex Is System.Security.SecurityException
            Return False
        End Try
    End Function

    Public Shared Function PowerShellPath() As String
        Return Path.Combine(Environment.SystemDirectory, "WindowsPowerShell", "v1.0", "powershell.exe")
    End Function

    ''' <summary>Starts a process as administrator; the user is asked unless this process already is one.</summary>
    Public Shared Function ElevatedStartInfo(fileName As String, arguments As String) As ProcessStartInfo
        ' The runas verb works only through the shell, so UseShellExecute must be True.
        Dim info As New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = True, .WindowStyle = ProcessWindowStyle.Hidden}
        ' A process that is already elevated starts the child without a prompt.
        If Not IsElevated() Then info.Verb = "runas"
        Return info
    End Function

    Public Shared Function StartElevated(info As ProcessStartInfo) As Process
        ' Process.Start can return Nothing when no new process was started, and every caller tests
        ' for that.
        Return Process.Start(info)
    End Function

    ''' <summary>One command-line argument in double quotes; inner quotes are escaped.</summary>
    Public Shared Function Quote(value As String) As String
        ' An input of C:\a"b becomes "C:\a\"b", and Nothing becomes "".
        Return """" & If(value, "").Replace("""", "\""") & """"
    End Function

    ''' <summary>This machine's first private IPv4 address on a working network; "" when none.</summary>
    Public Shared Function LanIP() As String
        Try
            For Each nic In NetworkInterface.GetAllNetworkInterfaces()
                ' Interfaces that are down and loopback adapters are skipped. The first match in
                ' enumeration order wins.
                If nic.OperationalStatus <> OperationalStatus.Up OrElse nic.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For
                For Each unicast In nic.GetIPProperties().UnicastAddresses
                    If unicast.Address.AddressFamily = AddressFamily.InterNetwork AndAlso IsPrivate(unicast.Address) Then Return unicast.Address.ToString()
                Next
            Next
        Catch ex As NetworkInformationException
        End Try
        Return ""
    End Function

    Public Shared Function IsPrivate(address As IPAddress) As Boolean
        If address Is Nothing OrElse address.AddressFamily <> AddressFamily.InterNetwork Then Return False
        Dim b = address.GetAddressBytes()
        Return b(0) = 10 OrElse (b(0) = 172 AndAlso b(1) >= 16 AndAlso b(1) <= 31) OrElse (b(0) = 192 AndAlso b(1) = 168)
    End Function

    Public Shared Function LanUrl(install As SilaWebServerInstall) As String
        If install Is Nothing Then Return ""
        Dim ip = LanIP()
        ' Falling back to loopback always produces a URL, but that URL works only on this machine.
        If ip = "" Then ip = "127.0.0.1"
        Return "http://" & ip & ":" & install.Port.ToString(Globalization.CultureInfo.InvariantCulture) & "/"
    End Function

    ''' <summary>Writes a secret file readable by the current user only (where the file system keeps rights).</summary>
    Public Shared Sub WritePrivateFile(filePath As String, content As String)
        ' The file first exists with default rights, and its access list is replaced afterwards.
        File.WriteAllText(filePath, content)
        Try
            Dim security As New System.Security.AccessControl.FileSecurity()
            ' Inheritance is turned off and inherited rules are dropped, leaving the current
            ' user's full-control rule as the only entry.
            security.SetAccessRuleProtection(True, False)
            security.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(WindowsIdentity.GetCurrent().User,
                System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.AccessControlType.Allow))
            File.SetAccessControl(filePath, security)
        Catch ex As Exception When TypeOf ex Is PlatformNotSupportedException OrElse TypeOf ex Is NotImplementedException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>Overwrites a secret file before deleting it.</summary>
    Public Shared Sub DeletePrivateFile(filePath As String)
        Try
            If Not File.Exists(filePath) Then Return
            ' New Byte(n) has n + 1 elements, so Length - 1 yields exactly Length zero bytes, and
            ' an empty file gets one byte before deletion.
            File.WriteAllBytes(filePath, New Byte(CInt(Math.Max(0, New FileInfo(filePath).Length - 1))) {})
            File.Delete(filePath)
        Catch ex As IOException
        End Try
    End Sub

End Class
