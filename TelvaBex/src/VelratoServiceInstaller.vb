Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.ServiceProcess
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

''' <summary>
''' Windows service installation, maintenance and removal for the Setup
''' Wizard, the management Settings page and command-line switches.
''' The service binaries are copied from the application installation
''' folder; they are never downloaded. Every operating-system step needs
''' an administrator token, which is requested in place with a `runas`
''' relaunch, and every failure is translated into one exit code so that
''' the caller can keep the system in its current mode.
'''
''' Consistency rules these flows keep:
'''   * The service binaries are replaced while the service is stopped.
'''   * The machine configuration file is re-ACLed after every write so
'''     that only the System account and Administrators can access it.
'''   * The shared runtime folders under ProgramData and the data and
'''     backup folders of the installation get explicit modify grants.
''' </summary>
Public NotInheritable Class VelratoServiceInstaller

    ''' <summary>State of the Windows service.</summary>
    Public Enum ServiceState
        NotInstalled = 0
        Stopped = 1
        Starting = 2
        Running = 3
        Stopping = 4
        Unknown = 9
    End Enum

    ''' <summary>
    ''' Checks whether the previously configured default company database
    ''' holds branch-server data. Replaceable for tests.
    ''' </summary>
    Friend Shared PreviousCompanyIsBranchReader As Func(Of VelratoServiceConnectionConfig, Boolean) = AddressOf PreviousCompanyIsBranchDatabase

    ''' <summary>
    ''' Argument list read by the option helpers.
    ''' </summary>
    Friend Shared CommandLine As IList(Of String) = New List(Of String)

    ''' <summary>
    ''' The configuration options that are forwarded to the elevated
    ''' instance when this process has to relaunch itself.
    ''' </summary>
    Private Shared ReadOnly OptionNames As String() = {"--config-server", "--config-user", "--config-password", "--config-registry", "--config-port", "--config-sharing", "--config-default"}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any failure except OutOfMemoryException counts as "not a branch database", whether the
    ''' server cannot be reached or the data is not found. The five-second timeout and the disabled
    ''' pooling keep this probe from stalling the installer or leaving a pooled connection open.
    ''' </summary>
    Private Shared Function PreviousCompanyIsBranchDatabase(previous As VelratoServiceConnectionConfig) As Boolean
        Try
            If previous Is Nothing OrElse String.IsNullOrWhiteSpace(previous.DefaultCompany) Then
                Return False
            End If
            Dim builder As New SqlConnectionStringBuilder(previous.CompanyConnectionString(previous.DefaultCompany)) With {
                .ConnectTimeout = 5,
                .Pooling = False
            }
            Using connection As New SqlConnection(builder.ConnectionString)
                connection.Open()
                Return VelratoBranchServerStore.TryRead(connection, Nothing) IsNot Nothing
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ''' <summary>Reads the state of the service from the operating system.</summary>
    Public Shared Function QueryState() As ServiceState
        ' Any exception from the service manager, such as access denied, is reported as Unknown
        ' rather than thrown.
        Try
            Using service As ServiceController = FindService()
                If service Is Nothing Then
                    Return ServiceState.NotInstalled
                End If
                Select Case service.Status
                    Case ServiceControllerStatus.Running
                        Return ServiceState.Running
                    Case ServiceControllerStatus.StartPending,
                         ServiceControllerStatus.ContinuePending
                        Return ServiceState.Starting
                    Case ServiceControllerStatus.StopPending
                        Return ServiceState.Stopping
                    ' Paused and PausePending also land here and are reported as Stopped.
                    Case Else
                        Return ServiceState.Stopped
                End Select
            End Using
        Catch
            Return ServiceState.Unknown
        End Try
    End Function

    Public Shared Function StateCaption(state As ServiceState) As String
        Select Case state
            Case ServiceState.NotInstalled
                Return "غير مثبتة"
            Case ServiceState.Running
                Return "تعمل"
            Case ServiceState.Starting
                Return "قيد التشغيل"
            Case ServiceState.Stopping
                Return "قيد الإيقاف"
            Case ServiceState.Stopped
                Return "متوقفة"
            Case Else
                Return "غير معروفة"
        End Select
    End Function

    ''' <summary>
    ''' The matching controller is returned undisposed and the caller must dispose it. Every
    ''' non-matching controller is disposed during the scan.
    ''' </summary>
    Private Shared Function FindService() As ServiceController
        Dim match As ServiceController = Nothing
        For Each candidate As ServiceController In ServiceController.GetServices()
            If match Is Nothing AndAlso String.Equals(candidate.ServiceName, "VelratoService", StringComparison.OrdinalIgnoreCase) Then
                match = candidate
            Else
                candidate.Dispose()
            End If
        Next
        Return match
    End Function

    ''' <summary>
    ''' True when the installed service differs from the service assembly
    ''' shipped inside this application package (hash comparison, so two
    ''' builds of the same size or date never look equal by accident).
    ''' A missing installed copy is outdated; an unreadable file is treated
    ''' as current.
    ''' </summary>
    Public Shared Function BinariesOutdated() As Boolean
        ' A missing packaged copy means there is nothing to install from, so the result is "not
        ' outdated". A locked or unreadable file also counts as current, so a brief lock never
        ' forces a reinstall.
        Try
            Dim packagedCopy As String = Path.Combine(Application.StartupPath, "TelvaBex.Service.exe")
            If Not File.Exists(packagedCopy) Then
                Return False
            End If
            Dim installedCopy As String = Path.Combine(VelratoServicePaths.BinFolder, "TelvaBex.Service.exe")
            If Not File.Exists(installedCopy) Then
                Return True
            End If
            Return Not String.Equals(HashOf(packagedCopy), HashOf(installedCopy), StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return False
        End Try
    End Function

    Private Shared Function HashOf(path As String) As String
        ' FileShare.ReadWrite lets the file be hashed while the running service still holds it
        ' open.
        Using stream As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using sha256 As SHA256 = SHA256.Create()
                ' The hash is uppercase hex with the dashes removed. The caller compares hashes
                ' ignoring case.
                Return BitConverter.ToString(sha256.ComputeHash(stream)).Replace("-", "")
            End Using
        End Using
    End Function

    ''' <summary>
    ''' True when the current process holds administrative rights.
    ''' </summary>
    Public Shared Function IsElevated() As Boolean
        ' Under UAC a filtered token does not report membership of the Administrators role, so
        ' this returns False until the process is relaunched with "runas".
        Using identity = WindowsIdentity.GetCurrent()
            Return New WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator)
        End Using
    End Function

    ''' <summary>
    ''' Performs one elevated step and returns its exit code. A denied
    ''' elevation prompt yields exit code 5; the extra arguments are
    ''' appended to the command line of the elevated instance.
    ''' </summary>
    Public Shared Function RunElevated(flag As String, Optional owner As IWin32Window = Nothing, Optional extraArguments As String = "") As Integer
        Dim arguments As String = flag
        If flag = "--install-service" Then
            ' The interactive owner SID is derived here, while the current
            ' identity is still the real desktop user, so the installer can
            ' grant that account access to the installation folder.
            arguments &= " --install-root """ & Application.StartupPath _
                & """ --owner-sid " & CurrentSid()
        End If
        If Not String.IsNullOrWhiteSpace(extraArguments) Then
            arguments &= " " & extraArguments.Trim()
        End If
        Try
            ' The handle lets the Windows error dialog, if one is shown, appear over the owner
            ' window.
            Dim parentHandle As IntPtr = If(owner Is Nothing, IntPtr.Zero, owner.Handle)
            Using process As Process = Process.Start(New ProcessStartInfo(Application.ExecutablePath, arguments) With {
                .UseShellExecute = True,
                .Verb = "runas",
                .WindowStyle = ProcessWindowStyle.Hidden,
                .WorkingDirectory = Application.StartupPath,
                .ErrorDialogParentHandle = parentHandle
            })
                If process Is Nothing Then
                    ' Exit code 6 maps to the generic failure caption, which points to the
                    ' installer log.
                    Return 6
                End If
                ' Polling every 200 ms and calling DoEvents keeps the calling form responsive
                ' while the elevated instance runs.
                While Not process.WaitForExit(200)
                    Application.DoEvents()
                End While
                Return process.ExitCode
            End Using
        Catch ex As System.ComponentModel.Win32Exception When ex.NativeErrorCode = 1223
            Return 5
        End Try
    End Function

    ''' <summary>
    ''' The codes match the entry points: 2 means the service files are missing, 5 means elevation
    ''' was declined, and 6 or any other code means failure.
    ''' </summary>
    Public Shared Function ResultCaption(exitCode As Integer) As String
        Select Case exitCode
            Case 0
                Return "تم."
            Case 2
                Return "ملفات الخدمة غير موجودة في مجلد البرنامج؛ حدّث البرنامج ثم أعد المحاولة."
            Case 5
                Return "لم تُمنح صلاحية المسؤول؛ لم يتغير شيء، ويبقى البرنامج يعمل بالطريقة الحالية."
            Case Else
                Return "تعذر إكمال العملية. التفاصيل في سجل الخدمة: " & Path.Combine(VelratoServicePaths.LogFolder, "installer.log")
        End Select
    End Function

    Private Shared Function CurrentSid() As String
        Using identity = WindowsIdentity.GetCurrent()
            Return identity.User.Value
        End Using
    End Function

#Region "Command-line options"

    ''' <summary>Returns the value following the named option, or Nothing.</summary>
    Private Shared Function OptionValue(name As String) As String
        ' The loop stops one short of the end, so an option given as the last argument has no
        ' value and yields Nothing. When an option appears twice, the first one wins.
        For index As Integer = 0 To CommandLine.Count - 2
            If String.Equals(CommandLine(index), name, StringComparison.OrdinalIgnoreCase) Then
                Return CommandLine(index + 1)
            End If
        Next
        Return Nothing
    End Function

    Private Shared Function HasOption(name As String) As Boolean
        Return CommandLine.Any(Function(argument) String.Equals(argument, name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Rebuilds the configuration options and switches of this process for
    ''' an elevated relaunch. Values that contain a quote are skipped.
    ''' </summary>
    Private Shared Function ForwardedOptions() As String
        Dim builder As New StringBuilder()
        For Each optionName As String In OptionNames
            Dim value As String = OptionValue(optionName)
            ' An option such as --config-port 1433 is forwarded as ` --config-port "1433"`. A
            ' value containing a quote would break that quoting, so it is not forwarded at all.
            If value IsNot Nothing AndAlso Not value.Contains("""") Then
                builder.Append(" " & optionName & " """ & value & New String("\"c, value.Length - value.TrimEnd("\"c).Length) & """")
            End If
        Next
        If HasOption("--no-offsite") Then
            builder.Append(" --no-offsite")
        End If
        If HasOption("--branch-only") Then
            builder.Append(" --branch-only")
        End If
        If HasOption("--start-service") Then
            builder.Append(" --start-service")
        End If
        Return builder.ToString()
    End Function

#End Region

#Region "Command-line entry points"

    ''' <summary>
    ''' Creates or updates the service silently: the service is stopped,
    ''' its binaries are copied from the installation folder, the machine
    ''' configuration is written, the service registration is created or
    ''' reconfigured, folder permissions are applied and the service is
    ''' started.
    ''' </summary>
    Friend Shared Function InstallFromCommandLine(installRoot As String, ownerSid As String) As Integer
        If String.IsNullOrWhiteSpace(installRoot) Then
            installRoot = Application.StartupPath
        End If
        ' A trailing backslash is removed because "C:\App\" placed before a closing quote would
        ' escape that quote on the relaunched command line.
        installRoot = installRoot.Trim().TrimEnd("\"c)
        If Not IsElevated() Then
            ' The SID is taken here, before elevation, so it still names the desktop user. The
            ' forwarded options carry the same configuration into the elevated instance.
            Return Relaunch("--install-service --install-root """ & installRoot & """ --owner-sid " & CurrentSid() & ForwardedOptions())
        End If
        Try
            ' Exit code 2 maps to the "service files missing" caption.
            If Not File.Exists(Path.Combine(installRoot, "TelvaBex.Service.exe")) OrElse
               Not File.Exists(Path.Combine(installRoot, "TelvaBex.exe")) Then
                Log("FILES_MISSING " & installRoot)
                Return 2
            End If

            ' The folders must exist before the copy and before the first log line is written.
            PrepareFolders()
            ' WaitForStatus throws if the service is not stopped within 90 seconds. The catch
            ' below turns that into exit code 6.
            StopService(TimeSpan.FromSeconds(90))
            ' The service is stopped, so its binaries can be replaced.
            For Each binary In New String() {"TelvaBex.Service.exe", "TelvaBex.Service.exe.config"}
                Dim candidate As String = Path.Combine(installRoot, binary)
                ' The .config file is optional. Existing copies are overwritten.
                If File.Exists(candidate) Then
                    File.Copy(candidate, Path.Combine(VelratoServicePaths.BinFolder, binary), True)
                End If
            Next
            File.WriteAllText(Path.Combine(VelratoServicePaths.BinFolder, "install-root.txt"), installRoot, Encoding.UTF8)
            ' The configuration is written before the service is registered or started, so the
            ' service finds it on its next start.
            WriteConfigFromCurrentUser()

            ' The service executable runs from the service Bin folder and
            ' receives the installation root on its command line.
            Dim serviceImage As String = """" & Path.Combine(VelratoServicePaths.BinFolder, "TelvaBex.Service.exe") _
                & """ --install-root """ & installRoot & """"
            ' Create and config pass the same binPath, delayed automatic start and LocalSystem
            ' account. Only the verb depends on whether the service already exists.
            If QueryState() = ServiceState.NotInstalled Then
                Sc("create VelratoService binPath= " & Quote(serviceImage) & " start= delayed-auto obj= LocalSystem DisplayName= " & Quote("خدمات سيلا"))
            Else
                Sc("config VelratoService binPath= " & Quote(serviceImage) & " start= delayed-auto obj= LocalSystem DisplayName= " & Quote("خدمات سيلا"))
            End If
            Sc("description VelratoService " & Quote("تشغّل خدمات سيلا على الجهاز الرئيسي (سيلا ويب، المتجر، سيلا AI، واتساب، أجهزة المختبر، النسخ الاحتياطي، والمعالجة الثقيلة للأجهزة الفرعية) عند تشغيل الجهاز حتى لو كان البرنامج مغلقًا."))
            ' The failure count resets after 86400 seconds, which is one day. The first three
            ' failures restart the service after 5, 30 and 60 seconds.
            Sc("failure VelratoService reset= 86400 actions= restart/5000/restart/30000/restart/60000")
            ' This makes the restart actions also apply when the service stops with a non-zero
            ' exit code. Its own failure does not abort the install.
            Sc("failureflag VelratoService 1", False)
            GrantSharedRuntimeFolders()
            ' Without an owner SID, the permissions of the installation folder are left as they
            ' are.
            If Not String.IsNullOrWhiteSpace(ownerSid) Then
                ProtectInstallFolder(installRoot, ownerSid)
            End If
            ' The service is started last, after all permissions are in place.
            StartService(TimeSpan.FromSeconds(60))
            Log("VELRATO_SERVICE_READY root=" & installRoot)
            Return 0
        Catch ex As Exception
            Log("INSTALL_FAILED " & ex.ToString())
            Return 6
        End Try
    End Function

    ''' <summary>
    ''' Updates the existing service configuration, re-ACLs it, and
    ''' restarts a running service under the new parameters so that the
    ''' management changes take effect immediately.
    ''' </summary>
    Friend Shared Function ConfigureFromCommandLine() As Integer
        If Not IsElevated() Then
            Return Relaunch("--configure-service" & ForwardedOptions())
        End If
        Try
            PrepareFolders()
            WriteConfigFromCurrentUser()
            ' In the Starting, Stopping, NotInstalled and Unknown states, the configuration is
            ' written but the service is not touched.
            Select Case QueryState()
                Case ServiceState.Stopped
                    If HasOption("--start-service") Then
                        StartService(TimeSpan.FromSeconds(60))
                    End If
                Case ServiceState.Running
                    ' A running service is restarted so that it reads the
                    ' new configuration.
                    StopService(TimeSpan.FromSeconds(90))
                    StartService(TimeSpan.FromSeconds(60))
                Case Else
            End Select
            Log("VELRATO_SERVICE_CONFIGURED")
            Return 0
        Catch ex As Exception
            Log("CONFIGURE_FAILED " & ex.ToString())
            Return 6
        End Try
    End Function

    ''' <summary>Stops and deletes the service (rollback safety path).</summary>
    Friend Shared Function UninstallFromCommandLine() As Integer
        If Not IsElevated() Then
            Return Relaunch("--uninstall-service")
        End If
        Try
            ' When the service is not installed, only the Bin folder is removed.
            If QueryState() <> ServiceState.NotInstalled Then
                StopService(TimeSpan.FromSeconds(90))
                Sc("delete VelratoService")
            End If
            ' A failure to delete the Bin folder, for example because a file is locked, is ignored
            ' and the uninstall still returns 0.
            Try
                If Directory.Exists(VelratoServicePaths.BinFolder) Then
                    Directory.Delete(VelratoServicePaths.BinFolder, True)
                End If
            Catch
            End Try
            Log("VELRATO_SERVICE_REMOVED")
            Return 0
        Catch ex As Exception
            Log("UNINSTALL_FAILED " & ex.ToString())
            Return 6
        End Try
    End Function

#End Region

#Region "Elevation and machine configuration"

    ''' <summary>
    ''' Re-runs this application as administrator with the supplied
    ''' arguments and waits for its exit code. A declined prompt yields 5.
    ''' </summary>
    Private Shared Function Relaunch(arguments As String) As Integer
        ' Unlike RunElevated, this blocks without pumping messages and has no owner window.
        Try
            Using process As Process = Process.Start(New ProcessStartInfo(Application.ExecutablePath, arguments) With {
                .UseShellExecute = True,
                .Verb = "runas",
                .WindowStyle = ProcessWindowStyle.Hidden,
                .WorkingDirectory = Application.StartupPath
            })
                If process Is Nothing Then
                    Return 6
                End If
                process.WaitForExit()
                Return process.ExitCode
            End Using
        Catch ex As System.ComponentModel.Win32Exception When ex.NativeErrorCode = 1223
            Return 5
        End Try
    End Function

    ''' <summary>
    ''' Writes the connection settings of the application (server, account,
    ''' registry database, port and sharing path) to the machine
    ''' configuration read by the service, then restricts that file to the
    ''' System account and Administrators.
    ''' </summary>
    Private Shared Sub WriteConfigFromCurrentUser()
        Dim server As String = My.Settings.server_name
        Dim config As VelratoServiceConnectionConfig
        ' Without a saved server name, the defaults are used. Command-line options below can still
        ' override them.
        If Not String.IsNullOrWhiteSpace(server) Then
            config = New VelratoServiceConnectionConfig()
            config.ServerName = server
            config.UserName = My.Settings.name_sa
            config.Password = My.Settings.pas_sa
            config.RegistryDatabase = If(String.IsNullOrWhiteSpace(My.Settings.Company_db), "A_TelvaBex", My.Settings.Company_db)
            config.AccessPort = Convert.ToString(My.Settings.AccessPort)
            config.SharingPath = Convert.ToString(My.Settings.SharingPath)
        Else
            config = VelratoServiceConnectionConfig.Defaults()
        End If
        ' Read the default company from the registry database; when none
        ' exists yet, the failure is ignored.
        Try
            ' When the read fails, DefaultCompany keeps whatever value it already had.
            config.DefaultCompany = SilaResidentDeviceSettings.ReadDefault(config.ServerName, config.RegistryDatabase)
        Catch
        End Try
        ' Options given on the command line win over the values above.
        If OptionValue("--config-server") IsNot Nothing Then
            config.ServerName = OptionValue("--config-server")
            ' IsDefault is cleared only when the server itself is overridden.
            config.IsDefault = False
        End If
        If OptionValue("--config-user") IsNot Nothing Then config.UserName = OptionValue("--config-user")
        If OptionValue("--config-password") IsNot Nothing Then config.Password = OptionValue("--config-password")
        If OptionValue("--config-registry") IsNot Nothing Then config.RegistryDatabase = OptionValue("--config-registry")
        If OptionValue("--config-port") IsNot Nothing Then config.AccessPort = OptionValue("--config-port")
        If OptionValue("--config-sharing") IsNot Nothing Then config.SharingPath = OptionValue("--config-sharing")
        If OptionValue("--config-default") IsNot Nothing Then config.DefaultCompany = OptionValue("--config-default")
        ' The flag is set from this run's switches only, so omitting --no-offsite clears an
        ' earlier value.
        config.NoOffsite = HasOption("--no-offsite")
        ' The branch-only role is decided from the switch, the previous
        ' configuration, the main-server setting and the previous default
        ' company database.
        Dim existingConfig As Boolean = File.Exists(VelratoServicePaths.ConfigFile)
        Dim previous As VelratoServiceConnectionConfig = VelratoServiceConnectionConfig.Load()
        ' Because of AndAlso, the database probe runs only when a configuration exists and it was
        ' not already branch-only.
        Dim legacyBranchDevice As Boolean = VelratoServiceBranchPolicy.OldBranchMainDevice(
            existingConfig,
            previous.BranchOnly,
            existingConfig AndAlso Not previous.BranchOnly AndAlso PreviousCompanyIsBranchReader(previous))
        config.BranchOnly = VelratoServiceBranchPolicy.BranchOnlyAfterConfigure(
            HasOption("--branch-only"),
            existingConfig,
            previous.BranchOnly,
            My.Settings.IsMainServer,
            legacyBranchDevice)
        ' The log line records neither the account name nor the password.
        Log("CONFIG server=" & config.ServerName & " registry=" & config.RegistryDatabase _
            & " default=" & config.DefaultCompany & " noOffsite=" & CStr(config.NoOffsite) _
            & " branchOnly=" & CStr(config.BranchOnly))
        ' This is the account of the running, possibly elevated, process.
        config.ConfiguredBy = Environment.UserName
        config.Save()
        ' The ACL is reapplied after every Save. /inheritance:r drops inherited entries and
        ' /grant:r replaces the existing grants, leaving full control for the System account and
        ' Administrators only.
        Icacls(Quote(VelratoServicePaths.ConfigFile) & " /inheritance:r /grant:r *S-1-5-18:F *S-1-5-32-544:F")
    End Sub

    ''' <summary>
    ''' Ensures the service folders exist and replaces the permissions of
    ''' the service root: inheritance is removed, the System account and
    ''' Administrators get full control and BUILTIN\Users read access only.
    ''' </summary>
    Private Shared Sub PrepareFolders()
        Directory.CreateDirectory(VelratoServicePaths.BinFolder)
        Directory.CreateDirectory(VelratoServicePaths.StatusFolder)
        Directory.CreateDirectory(VelratoServicePaths.LogFolder)
        ' The root ACL is replaced on every run. (OI)(CI) carries each grant down to files and
        ' subfolders.
        Icacls(Quote(VelratoServicePaths.Root) & " /inheritance:r /grant:r *S-1-5-18:(OI)(CI)F *S-1-5-32-544:(OI)(CI)F *S-1-5-32-545:(OI)(CI)RX")
    End Sub

    ''' <summary>
    ''' Creates the shared runtime folders under ProgramData and gives
    ''' BUILTIN\Users modify access to them. A folder that cannot be
    ''' prepared is logged and skipped.
    ''' </summary>
    Private Shared Sub GrantSharedRuntimeFolders()
        Dim programData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        For Each relative In New String() {"VelratoLic", "Velrato Technology\TelvaBex\Licenses", "TelvaBex\WhatsApp", "VELRATO\StoreConnector", "VelratoWeb\tls"}
            Dim folder As String = Path.Combine(programData, relative)
            Try
                Directory.CreateDirectory(folder)
                ' Plain /grant adds to the existing entries without removing any. A non-zero
                ' icacls exit code is only logged, not thrown.
                Icacls(Quote(folder) & " /grant *S-1-5-32-545:(OI)(CI)M", False)
            Catch ex As Exception
                Log("GRANT_SKIPPED " & relative & " " & ex.GetType().Name)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Limits the install folder so that ordinary accounts cannot
    ''' overwrite the program files: inherited entries are copied, the broad
    ''' grants (Users, Authenticated Users, Everyone) are removed, then the
    ''' System account, Administrators and the interactive owner are granted
    ''' access with read access for Users and Authenticated Users. The data
    ''' and backup folders get modify access for Authenticated Users.
    ''' </summary>
    Private Shared Sub ProtectInstallFolder(installRoot As String, ownerSid As String)
        ' Only "S-1-" followed by digits and dashes is accepted, because the SID is inserted
        ' unquoted into the icacls command line.
        If Not Regex.IsMatch(ownerSid, "^S-1-[0-9-]+$") Then
            Log("OWNER_SID_INVALID")
            Return
        End If
        Dim target As String = Quote(installRoot)
        ' Inherited entries are first turned into explicit ones, so removing the broad grants next
        ' leaves every other entry in place.
        Icacls(target & " /inheritance:d")
        ' Failure is tolerated, for example when none of these entries exist.
        Icacls(target & " /remove:g *S-1-5-32-545 *S-1-5-11 *S-1-1-0", False)
        ' Users and Authenticated Users come back with read and execute only. The owner gets
        ' modify.
        Icacls(target & " /grant *S-1-5-18:(OI)(CI)F *S-1-5-32-544:(OI)(CI)F *" & ownerSid & ":(OI)(CI)M *S-1-5-32-545:(OI)(CI)RX *S-1-5-11:(OI)(CI)RX")
        For Each sharedRelative In New String() {"DATA", "BakUps", "Backup"}
            Dim sharedFolder As String = Path.Combine(installRoot, sharedRelative)
            Directory.CreateDirectory(sharedFolder)
            Icacls(Quote(sharedFolder) & " /grant *S-1-5-11:(OI)(CI)M", False)
        Next
    End Sub

    ''' <summary>
    ''' Stops the service when it runs and waits for termination.
    ''' </summary>
    Private Shared Sub StopService(timeout As TimeSpan)
        Using service As ServiceController = FindService()
            If service Is Nothing OrElse service.Status = ServiceControllerStatus.Stopped Then
                Return
            End If
            ' A service already in StopPending is only waited for, not asked to stop again.
            If service.Status <> ServiceControllerStatus.StopPending Then
                service.Stop()
            End If
            service.WaitForStatus(ServiceControllerStatus.Stopped, timeout)
        End Using
    End Sub

    ''' <summary>Transitions to the running state and waits for readiness.</summary>
    Private Shared Sub StartService(timeout As TimeSpan)
        Using service As ServiceController = FindService()
            If service Is Nothing Then
                ' Throwing here makes the install fail with exit code 6 instead of reporting
                ' success.
                Throw New InvalidOperationException("The service was not created.")
            End If
            If service.Status = ServiceControllerStatus.Running Then
                Return
            End If
            service.Start()
            service.WaitForStatus(ServiceControllerStatus.Running, timeout)
        End Using
    End Sub

    Private Shared Sub Sc(arguments As String, Optional mustSucceed As Boolean = True)
        RunTool("sc.exe", arguments, mustSucceed)
    End Sub

    Private Shared Sub Icacls(arguments As String, Optional mustSucceed As Boolean = True)
        RunTool("icacls.exe", arguments, mustSucceed)
    End Sub

    ''' <summary>
    ''' Runs a system tool from the Windows system folder, never via the
    ''' PATH, logs its output and throws on a non-zero exit code when
    ''' success is required.
    ''' </summary>
    Private Shared Sub RunTool(tool As String, arguments As String, mustSucceed As Boolean)
        ' A 32-bit process on 64-bit Windows is redirected from System32
        ' to SysWOW64; the 64-bit tools are therefore invoked through
        ' %Windows%\Sysnative when that folder exists.
        Dim systemFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
        Dim native As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "Sysnative")
        ' Sysnative exists only for a 32-bit process on 64-bit Windows. Otherwise System32 is used
        ' directly.
        Dim tools As String = If(Directory.Exists(native), Path.Combine(native, tool), Path.Combine(systemFolder, tool))
        Dim psi As New ProcessStartInfo(tools, arguments)
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using process As Process = Process.Start(psi)
            Dim output As String = process.StandardOutput.ReadToEnd() & process.StandardError.ReadToEnd()
            process.WaitForExit()
            ' Newlines are replaced so each tool call stays on one log line.
            Log(tool & " " & Mask(arguments) & " => " & CStr(process.ExitCode) & " " & output.Trim().Replace(Environment.NewLine, " | "))
            If mustSucceed AndAlso process.ExitCode <> 0 Then
                Throw New InvalidOperationException(tool & " failed (" & CStr(process.ExitCode) & ").")
            End If
        End Using
    End Sub

    ''' <summary>Returns the arguments unchanged for logging; tool arguments carry no secret.</summary>
    Private Shared Function Mask(arguments As String) As String
        Return arguments
    End Function

    Private Shared Function Quote(value As String) As String
        ' Inner quotes are escaped with a backslash. For example, C:\a becomes "C:\a".
        Return """" & value.Replace("""", "\""") & """"
    End Function

    ''' <summary>
    ''' Appends a line to the installer log of the service.
    ''' </summary>
    Private Shared Sub Log(line As String)
        VelratoServicePaths.WriteLog("installer", line)
    End Sub

#End Region

End Class
