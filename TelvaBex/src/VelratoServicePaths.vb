' Gives the service and the main program one shared set of names, argument strings and file
' locations under a single root, plus small helpers for status JSON, logs and the branch-only
' mark. Every folder and file property is recomputed from Root on each read, so changing
' RootOverride or VELRATO_SERVICE_ROOT moves all of them together. JSON writes go through a
' temporary file and a replace. The read and write helpers catch their own errors and return
' False, Nothing or simply return, so callers get no exception from them.
Imports System.IO
Imports System.Runtime.Serialization.Json
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' مسارات ومسميات مشتركة بين خدمة ويندوز سيلا والبرنامج نفسه (التثبيت/الحالة/السجل).
''' </summary>
Public NotInheritable Class VelratoServicePaths

    Public Const ServiceName As String = "VelratoService"
    Public Const DisplayName As String = "خدمات سيلا"
    Public Const Description As String =
        "تشغّل خدمات سيلا على الجهاز الرئيسي (سيلا ويب، المتجر، سيلا AI، واتساب، أجهزة المختبر، النسخ الاحتياطي، والمعالجة الثقيلة للأجهزة الفرعية) عند تشغيل الجهاز حتى لو كان البرنامج مغلقًا."

    ''' <summary>
    ''' These are argument strings, and changing a value here changes it for every caller that
    ''' builds or reads a command line with these constants.
    ''' </summary>
    Public Const ChildFlag As String = "--sila-service-company"
    Public Const WithOffsiteFlag As String = "--with-offsite"
    Public Const LocalCopyOnlyFlag As String = "--local-copy-only"
    Public Const BranchOnlyOption As String = "--branch-only"
    Public Const InstallFlag As String = "--install-service"
    Public Const ConfigureFlag As String = "--configure-service"
    Public Const UninstallFlag As String = "--uninstall-service"
    Public Const InstallRootFlag As String = "--install-root"
    Public Const SupervisorExe As String = "TelvaBex.Service.exe"
    Public Const UpdateLockName As String = ".TelvaBex-Update.install.lock"

    ''' <summary>
    ''' This can be set from within the assembly, and when non-empty it redirects Root and therefore
    ''' every path below it, including the config file.
    ''' </summary>
    Friend Shared RootOverride As String

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Root As String
        Get
            ' Precedence is the in-process override, then VELRATO_SERVICE_ROOT, then common
            ' application data. An empty override or a blank variable falls through to the next.
            If Not String.IsNullOrEmpty(RootOverride) Then Return RootOverride
            Dim fromEnv As String = Environment.GetEnvironmentVariable("VELRATO_SERVICE_ROOT")
            If Not String.IsNullOrWhiteSpace(fromEnv) Then Return fromEnv
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                                "Velrato Technology", "TelvaBex", "Service")
        End Get
    End Property

    Public Shared ReadOnly Property BinFolder As String
        Get
            Return Path.Combine(Root, "bin")
        End Get
    End Property
    Public Shared ReadOnly Property StatusFolder As String
        Get
            Return Path.Combine(Root, "status")
        End Get
    End Property
    Public Shared ReadOnly Property LogFolder As String
        Get
            Return Path.Combine(Root, "logs")
        End Get
    End Property
    Public Shared ReadOnly Property ConfigFile As String
        Get
            Return Path.Combine(Root, "service-connection.dat")
        End Get
    End Property

    Public Shared ReadOnly Property SupervisorStatusFile As String
        Get
            Return Path.Combine(StatusFolder, "supervisor.json")
        End Get
    End Property

    Public Shared ReadOnly Property BranchOnlyMarkFile As String
        Get
            Return Path.Combine(StatusFolder, "branch-only.mark")
        End Get
    End Property

    ''' <summary>
    ''' An access error during the check is reported as not marked.
    ''' </summary>
    Public Shared Function BranchOnlyMarked() As Boolean
        Try
            Return File.Exists(BranchOnlyMarkFile)
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub SetBranchOnlyMark(marked As Boolean)
        Try
            If marked Then
                Directory.CreateDirectory(StatusFolder)
                ' Only the file's existence matters to BranchOnlyMarked, and an existing mark is
                ' left untouched, so repeated calls do not rewrite it.
                If Not File.Exists(BranchOnlyMarkFile) Then File.WriteAllText(BranchOnlyMarkFile, "branch-only", Encoding.ASCII)
            ElseIf File.Exists(BranchOnlyMarkFile) Then
                File.Delete(BranchOnlyMarkFile)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The name is trimmed, upper-cased and hashed with SHA-256, and the first 8 bytes are kept as
    ''' 16 hex characters. So " Sales " and "SALES" share one key, and Nothing hashes like an empty
    ''' name.
    ''' </summary>
    Public Shared Function CompanyKey(database As String) As String
        Using sha As SHA256 = SHA256.Create()
            Dim bytes = sha.ComputeHash(Encoding.UTF8.GetBytes((If(database, String.Empty)).Trim().ToUpperInvariant()))
            Return BitConverter.ToString(bytes, 0, 8).Replace("-", String.Empty)
        End Using
    End Function

    Public Shared Function CompanyStatusFile(database As String) As String
        Return Path.Combine(StatusFolder, "company-" & CompanyKey(database) & ".json")
    End Function

    Public Shared Function OffsiteStateFile() As String
        Return Path.Combine(StatusFolder, "offsite-backup.json")
    End Function

    ''' <summary>
    ''' The Global\ prefix puts the named event in the machine-wide namespace, so a process in
    ''' another session can open it by the same key.
    ''' </summary>
    Public Shared Function StopEventName(database As String) As String
        Return "Global\VelratoService.Stop." & CompanyKey(database)
    End Function

    Public Shared Function UpdateLockPath(installRoot As String) As String
        Return Path.Combine(installRoot, UpdateLockName)
    End Function

    Public Shared Sub WriteLog(name As String, line As String)
        Try
            Directory.CreateDirectory(LogFolder)
            Dim logPath = Path.Combine(LogFolder, name & ".log")
            Dim info = New FileInfo(logPath)
            ' A log larger than 2 MiB is renamed to name.log.1, replacing any earlier .1 file, so
            ' at most one older generation is kept next to the live file.
            If info.Exists AndAlso info.Length > 2 * 1024 * 1024 Then
                Dim previous = logPath & ".1"
                If File.Exists(previous) Then File.Delete(previous)
                File.Move(logPath, previous)
            End If
            ' Timestamps use local time, unlike the UTC dates in the status and config files.
            File.AppendAllText(logPath, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & line & Environment.NewLine, Encoding.UTF8)
        Catch
        End Try
    End Sub

    Public Shared Sub WriteJson(Of T)(file As String, value As T)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            ' The serializer writes to a side file first and File.Replace swaps it in, so a reader
            ' never sees half a document; errors are caught and the call returns either way.
            Dim temp As String = file & ".tmp"
            Using stream As FileStream = System.IO.File.Create(temp)
                Call New DataContractJsonSerializer(GetType(T)).WriteObject(stream, value)
            End Using
            If System.IO.File.Exists(file) Then
                System.IO.File.Replace(temp, file, Nothing)
            Else
                System.IO.File.Move(temp, file)
            End If
        Catch
        End Try
    End Sub

    Public Shared Function ReadJson(Of T As Class)(file As String) As T
        Try
            If Not System.IO.File.Exists(file) Then Return Nothing
            ' ReadWrite and Delete sharing lets this read go ahead while WriteJson replaces the
            ' same file, and a missing file, a parse error or an object of another type all give
            ' Nothing.
            Using stream As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                Return TryCast(New DataContractJsonSerializer(GetType(T)).ReadObject(stream), T)
            End Using
        Catch
            Return Nothing
        End Try
    End Function

End Class
