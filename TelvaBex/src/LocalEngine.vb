' Wraps the host machine, the local-machine registry and process launching behind
' ILocalEngineHost, ILocalEngineRegistry and ILocalEngineRunner. The host reports folder and OS
' facts and runs guarded file-system checks that turn the caught I/O errors into False or an empty
' list. The registry class reads either the 32-bit or the 64-bit registry view and returns
' whatever records it could collect. The runner starts a process, polls for exit, cancellation or
' timeout, and kills the process tree if it is still running. Outcomes come back as flags on
' LocalEngineRunResult rather than as thrown exceptions.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Threading
Imports Microsoft.Win32

Friend NotInheritable Class LocalEngineRealHost
    Implements ILocalEngineHost

    ''' <summary>
    ''' The layout follows the native version-info structure. The fixed 128-character inline string
    ''' is part of the marshalled size that WindowsVersion writes into dwOSVersionInfoSize before
    ''' the call.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Structure OsVersionInfo
        Public dwOSVersionInfoSize As Integer
        Public dwMajorVersion As Integer
        Public dwMinorVersion As Integer
        Public dwBuildNumber As Integer
        Public dwPlatformId As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)>
        Public szCSDVersion As String
    End Structure

    ''' <summary>
    ''' A zero return means success. WindowsVersion treats any other value, or a failure to bind or
    ''' marshal the call, as a reason to use the runtime's version instead.
    ''' </summary>
    <DllImport("ntdll.dll")>
    Private Shared Function RtlGetVersion(ByRef info As OsVersionInfo) As Integer
    End Function

    Public ReadOnly Property MachineName As String Implements ILocalEngineHost.MachineName
        Get
            Return Environment.MachineName
        End Get
    End Property

    Public ReadOnly Property LocalAppData As String Implements ILocalEngineHost.LocalAppData
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        End Get
    End Property

    Public ReadOnly Property WindowsDirectory As String Implements ILocalEngineHost.WindowsDirectory
        Get
            ' This comes straight from the environment, so it is Nothing when SystemRoot is unset.
            Return Environment.GetEnvironmentVariable("SystemRoot")
        End Get
    End Property

    Public ReadOnly Property Is64BitOs As Boolean Implements ILocalEngineHost.Is64BitOs
        Get
            Return Environment.Is64BitOperatingSystem
        End Get
    End Property

    Public ReadOnly Property Is64BitProcess As Boolean Implements ILocalEngineHost.Is64BitProcess
        Get
            Return Environment.Is64BitProcess
        End Get
    End Property

    Public ReadOnly Property ProgramFilesDirectories As IList(Of String) Implements ILocalEngineHost.ProgramFilesDirectories
        Get
            Dim dirs As New List(Of String)()
            ' The order sets the priority. ProgramW6432 comes first so the native folder leads
            ' even in a 32-bit process. A later variable holding the same path, compared
            ' case-insensitively, is skipped. For example, if ProgramW6432 and ProgramFiles both
            ' hold the same path and ProgramFiles(x86) holds another, the list has two entries.
            Dim variables As String() = {"ProgramW6432", "ProgramFiles", "ProgramFiles(x86)"}
            For Each v As String In variables
                Dim value As String = Environment.GetEnvironmentVariable(v)
                If Not String.IsNullOrEmpty(value) AndAlso Not dirs.Contains(value, StringComparer.OrdinalIgnoreCase) Then
                    dirs.Add(value)
                End If
            Next

            Return dirs
        End Get
    End Property

    Public ReadOnly Property ProgramBaseDirectory As String Implements ILocalEngineHost.ProgramBaseDirectory
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>
    ''' Returns major, minor and build from the kernel call when it succeeds. If the call fails or
    ''' throws one of the caught interop exceptions, it returns Environment.OSVersion.Version.
    ''' </summary>
    Public Function WindowsVersion() As Version Implements ILocalEngineHost.WindowsVersion
        Try
            Dim info As New OsVersionInfo()
            ' The native call reads this size field, so it must be set before the call.
            info.dwOSVersionInfoSize = Marshal.SizeOf(GetType(OsVersionInfo))
            If RtlGetVersion(info) = 0 Then
                Return New Version(info.dwMajorVersion, info.dwMinorVersion, info.dwBuildNumber)
            End If
        Catch ex As DllNotFoundException
        Catch ex As EntryPointNotFoundException
        Catch ex As MarshalDirectiveException
        End Try

        Return Environment.OSVersion.Version
    End Function

    Public Function FileExists(path As String) As Boolean Implements ILocalEngineHost.FileExists
        Try
            ' A null or empty path short-circuits to False without touching the file system. Every
            ' caught exception also yields False, so "absent" and "inaccessible" look the same to
            ' callers.
            Return Not String.IsNullOrEmpty(path) AndAlso File.Exists(path)
        Catch ex As IOException
            Return False

        Catch ex As UnauthorizedAccessException
            Return False

        Catch ex As ArgumentException
            Return False

        Catch ex As NotSupportedException
            Return False
        End Try
    End Function

    Public Function DirectoryExists(path As String) As Boolean Implements ILocalEngineHost.DirectoryExists
        Try
            ' Follows the same rules as FileExists: empty input and every caught exception both
            ' give False.
            Return Not String.IsNullOrEmpty(path) AndAlso Directory.Exists(path)
        Catch ex As IOException
            Return False

        Catch ex As UnauthorizedAccessException
            Return False

        Catch ex As ArgumentException
            Return False

        Catch ex As NotSupportedException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The listing is not recursive. A missing folder or any caught exception leaves the list
    ''' empty. AddRange only runs after GetFiles returns the whole array, so a failure never leaves
    ''' a partial list.
    ''' </summary>
    Public Function ListFiles(folder As String, pattern As String) As List(Of String) Implements ILocalEngineHost.ListFiles
        Dim files As New List(Of String)()
        Try
            If Directory.Exists(folder) Then
                files.AddRange(Directory.GetFiles(folder, pattern, SearchOption.TopDirectoryOnly))
            End If
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        Catch ex As ArgumentException
        Catch ex As NotSupportedException
        End Try

        Return files
    End Function

    Public Function IsReparsePoint(path As String) As Boolean Implements ILocalEngineHost.IsReparsePoint
        Try
            ' GetAttributes works for both files and directories. A missing path raises an
            ' IOException subtype, which is reported as False.
            Return (File.GetAttributes(path) And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint
        Catch ex As IOException
            Return False

        Catch ex As UnauthorizedAccessException
            Return False

        Catch ex As ArgumentException
            Return False

        Catch ex As NotSupportedException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The delete is recursive, and unlike the other file-system members it catches nothing, so
    ''' failures reach the caller.
    ''' </summary>
    Public Sub DeleteDirectory(path As String) Implements ILocalEngineHost.DeleteDirectory
        Directory.Delete(path, True)
    End Sub

    ''' <summary>
    ''' Returns True when the whole wait passed without cancellation and False once cancellation is
    ''' signalled. For example, a 500 ms wait cancelled after 100 ms makes WaitOne return True, so
    ''' this returns False. A zero or negative duration does not wait and only reports the token's
    ''' current state.
    ''' </summary>
    Public Function WaitOrCancel(milliseconds As Integer, token As CancellationToken) As Boolean Implements ILocalEngineHost.WaitOrCancel
        If milliseconds <= 0 Then
            Return Not token.IsCancellationRequested
        End If

        Return Not token.WaitHandle.WaitOne(milliseconds)
    End Function
End Class

Friend NotInheritable Class LocalEngineRealRegistry
    Implements ILocalEngineRegistry

    Private Const LocalDbKey As String = "SOFTWARE\Microsoft\Microsoft SQL Server Local DB\Installed Versions"
    Private Const InstanceNamesKey As String = "SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL"

    ''' <summary>
    ''' A request for the 64-bit view on a 32-bit OS yields Nothing. Both readers then return an
    ''' empty list instead of reading the 32-bit view a second time.
    ''' </summary>
    Private Shared Function OpenBase(is64View As Boolean) As RegistryKey
        If is64View AndAlso Not Environment.Is64BitOperatingSystem Then
            Return Nothing
        End If

        Return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, If(is64View, RegistryView.Registry64, RegistryView.Registry32))
    End Function

    ''' <summary>
    ''' Each subkey name becomes VersionKey, and the text of its InstanceAPIPath value becomes
    ''' InstanceApiPath. The path is "" when the child key cannot be opened or the value is missing.
    ''' A caught exception stops enumeration, and the records gathered so far are still returned.
    ''' </summary>
    Public Function LocalDbVersions(is64View As Boolean) As List(Of LocalDbRegistryRecord) Implements ILocalEngineRegistry.LocalDbVersions
        Dim result As New List(Of LocalDbRegistryRecord)()
        Try
            Using baseKey As RegistryKey = OpenBase(is64View)
                If baseKey Is Nothing Then
                    Return result
                End If

                Using key As RegistryKey = baseKey.OpenSubKey(LocalDbKey, False)
                    If key Is Nothing Then
                        Return result
                    End If

                    For Each name As String In key.GetSubKeyNames()
                        Using child As RegistryKey = key.OpenSubKey(name, False)
                            Dim instanceApi As Object = If(child Is Nothing, Nothing, child.GetValue("InstanceAPIPath"))
                            result.Add(New LocalDbRegistryRecord() With {
                                .VersionKey = name,
                                .InstanceApiPath = If(instanceApi Is Nothing, "", instanceApi.ToString())
                            })
                        End Using
                    Next
                End Using
            End Using
        Catch ex As System.Security.SecurityException
        Catch ex As UnauthorizedAccessException
        Catch ex As IOException
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The instance-names key is read through its values, not its subkeys. Each value name becomes
    ''' Name and its data becomes InstanceId. As with LocalDbVersions, a caught exception returns a
    ''' partial list.
    ''' </summary>
    Public Function SqlInstances(is64View As Boolean) As List(Of SqlInstanceRecord) Implements ILocalEngineRegistry.SqlInstances
        Dim result As New List(Of SqlInstanceRecord)()
        Try
            Using baseKey As RegistryKey = OpenBase(is64View)
                If baseKey Is Nothing Then
                    Return result
                End If

                Using key As RegistryKey = baseKey.OpenSubKey(InstanceNamesKey, False)
                    If key Is Nothing Then
                        Return result
                    End If

                    For Each name As String In key.GetValueNames()
                        Dim instanceId As Object = key.GetValue(name)
                        result.Add(New SqlInstanceRecord() With {
                            .Name = name,
                            .InstanceId = If(instanceId Is Nothing, "", instanceId.ToString())
                        })
                    Next
                End Using
            End Using
        Catch ex As System.Security.SecurityException
        Catch ex As UnauthorizedAccessException
        Catch ex As IOException
        End Try

        Return result
    End Function
End Class

Friend NotInheritable Class LocalEngineRealRunner
    Implements ILocalEngineRunner

    ''' <summary>
    ''' taskkill with /T /F ends the process and its children, waiting up to 8 seconds. Kill then
    ''' stops the root process if taskkill could not start or left it running. Errors from either
    ''' step are swallowed.
    ''' </summary>
    Private Shared Sub KillTree(proc As Process)
        Try
            Using taskKill As Process = Process.Start(New ProcessStartInfo(Path.Combine(Environment.SystemDirectory, "taskkill.exe"), "/PID " & proc.Id.ToString(CultureInfo.InvariantCulture) & " /T /F") With {.UseShellExecute = False, .CreateNoWindow = True})
                If taskKill IsNot Nothing Then
                    taskKill.WaitForExit(8000)
                End If
            End Using
        Catch ex As Win32Exception
        Catch ex As InvalidOperationException
        End Try

        Try
            If Not proc.HasExited Then
                proc.Kill()
            End If
        Catch ex As Win32Exception
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Runs the program hidden with both output streams redirected. It waits for exit, cancellation
    ''' or timeout, whichever comes first, and always returns a result object instead of throwing on
    ''' start failures.
    ''' </summary>
    Public Function Run(fileName As String, arguments As String, timeoutMilliseconds As Integer, token As CancellationToken) As LocalEngineRunResult Implements ILocalEngineRunner.Run
        Dim result As New LocalEngineRunResult()
        Dim startInfo As New ProcessStartInfo(fileName, arguments) With {
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True
        }

        Dim proc As Process = Nothing
        Try
            proc = Process.Start(startInfo)
        Catch ex As Exception When TypeOf ex Is Win32Exception OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is FileNotFoundException
            result.StartFailed = True
            result.Message = ex.GetType().Name
            Return result
        End Try

        If proc Is Nothing Then
            result.StartFailed = True
            Return result
        End If

        Using proc
            ' Both streams are drained from the start. A child that fills an unread pipe buffer
            ' blocks and never exits, and the loop would then always report a timeout.
            Dim stdOutTask As Task(Of String) = proc.StandardOutput.ReadToEndAsync()
            Dim stdErrTask As Task(Of String) = proc.StandardError.ReadToEndAsync()
            Dim clock As Stopwatch = Stopwatch.StartNew()
            Dim exited As Boolean = False
            ' Each pass waits up to 100 ms and checks cancellation only after a wait that did not
            ' end in exit. The condition sits at the bottom, so even a zero timeout gets one wait.
            ' A 1000 ms timeout gives roughly ten passes.
            Do
                If proc.WaitForExit(100) Then
                    exited = True
                    Exit Do
                End If

                If token.IsCancellationRequested Then
                    result.Cancelled = True
                    Exit Do
                End If
            Loop While clock.ElapsedMilliseconds < timeoutMilliseconds

            ' TimedOut is set only when neither exit nor cancellation ended the loop, so the two
            ' flags never both hold.
            If Not exited AndAlso Not result.Cancelled Then
                result.TimedOut = True
            End If

            ' A process that was not seen to exit gets no ExitCode, which stays 0. Callers must
            ' check TimedOut and Cancelled before trusting ExitCode.
            If Not exited Then
                KillTree(proc)
                proc.WaitForExit(3000)
            Else
                proc.WaitForExit()
                result.ExitCode = proc.ExitCode
            End If

            Try
                ' The waits are bounded, so a stream still held open, for example by a surviving
                ' child process, leaves its field at "". If the stdout read faulted, the exception
                ' skips the stderr read as well.
                If stdOutTask.Wait(2000) Then
                    result.StdOut = stdOutTask.Result
                End If

                If stdErrTask.Wait(1000) Then
                    result.StdErr = stdErrTask.Result
                End If
            Catch ex As AggregateException
            End Try
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Checks whether the current token is in the Administrators role. If it is not, RunElevated
    ''' takes the runas path.
    ''' </summary>
    Private Shared Function IsElevated() As Boolean
        Using identity As WindowsIdentity = WindowsIdentity.GetCurrent()
            Return (New WindowsPrincipal(identity)).IsInRole(WindowsBuiltInRole.Administrator)
        End Using
    End Function

    Public Function RunElevated(fileName As String, arguments As String, timeoutMilliseconds As Integer, token As CancellationToken) As LocalEngineRunResult Implements ILocalEngineRunner.RunElevated
        ' An already elevated caller goes through Run, which also captures output and kills the
        ' tree on timeout or cancellation.
        If IsElevated() Then
            Return Run(fileName, arguments, timeoutMilliseconds, token)
        End If

        Dim result As New LocalEngineRunResult()
        ' Shell execution is needed for the runas verb but rules out redirection, so StdOut and
        ' StdErr stay "" on this path.
        Dim startInfo As New ProcessStartInfo(fileName, arguments) With {
            .UseShellExecute = True,
            .Verb = "runas",
            .WindowStyle = ProcessWindowStyle.Hidden
        }

        Dim proc As Process = Nothing
        Try
            proc = Process.Start(startInfo)
        Catch ex As Win32Exception When ex.NativeErrorCode = 1223
            result.ConsentDeclined = True
            Return result
        Catch ex As Exception When TypeOf ex Is Win32Exception OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is FileNotFoundException
            result.StartFailed = True
            result.Message = ex.GetType().Name
            Return result
        End Try

        If proc Is Nothing Then
            result.StartFailed = True
            Return result
        End If

        Using proc
            Dim clock As Stopwatch = Stopwatch.StartNew()
            ' Polls every 200 ms. On cancellation or timeout it returns without stopping the
            ' elevated process, which keeps running.
            Do
                If proc.WaitForExit(200) Then
                    result.ExitCode = proc.ExitCode
                    Return result
                End If

                If token.IsCancellationRequested Then
                    result.Cancelled = True
                    Return result
                End If
            Loop While clock.ElapsedMilliseconds < timeoutMilliseconds

            result.TimedOut = True
        End Using

        Return result
    End Function
End Class
