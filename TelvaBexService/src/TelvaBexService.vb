Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Fixed names, command-line flags and file locations for the service, all under one root, plus
''' file helpers that swallow their own errors.
''' </summary>
Public NotInheritable Class VelratoServicePaths
    Public Const ServiceName As String = "VelratoService"
    Public Const DisplayName As String = "خدمات سيلا"
    Public Const Description As String = "تشغّل خدمات سيلا على الجهاز الرئيسي (سيلا ويب، المتجر، سيلا AI، واتساب، أجهزة المختبر، النسخ الاحتياطي، والمعالجة الثقيلة للأجهزة الفرعية) عند تشغيل الجهاز حتى لو كان البرنامج مغلقًا."
    Public Const ChildFlag As String = "--sila-service-company"
    Public Const WithOffsiteFlag As String = "--with-offsite"
    Public Const LocalCopyOnlyFlag As String = "--local-copy-only"
    Public Const BranchOnlyOption As String = "--branch-only"
    Public Const InstallFlag As String = "--install-service"
    Public Const ConfigureFlag As String = "--configure-service"
    Public Const UninstallFlag As String = "--uninstall-service"
    Public Const InstallRootFlag As String = "--install-root"
    Public Const SupervisorExe As String = "TelvaBex.Service.exe"
    ''' Name of the lock file an update places in the installation root.
    Public Const UpdateLockName As String = ".TelvaBex-Update.install.lock"

    ''' <summary>
    ''' Takes precedence over the environment variable and the default location.
    ''' </summary>
    Friend Shared RootOverride As String

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Root() As String
        Get
            ' The order is override, then VELRATO_SERVICE_ROOT (ignored when blank), then a folder
            ' under common application data. Every other path is built from Root, so changing it
            ' moves bin, status, logs and the config file together.
            If Not String.IsNullOrEmpty(RootOverride) Then Return RootOverride
            Dim env As String = Environment.GetEnvironmentVariable("VELRATO_SERVICE_ROOT")
            If Not String.IsNullOrWhiteSpace(env) Then Return env
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Velrato Technology", "TelvaBex", "Service")
        End Get
    End Property

    Public Shared ReadOnly Property BinFolder() As String
        Get
            Return Path.Combine(Root, "bin")
        End Get
    End Property

    Public Shared ReadOnly Property StatusFolder() As String
        Get
            Return Path.Combine(Root, "status")
        End Get
    End Property

    Public Shared ReadOnly Property LogFolder() As String
        Get
            Return Path.Combine(Root, "logs")
        End Get
    End Property

    Public Shared ReadOnly Property ConfigFile() As String
        Get
            Return Path.Combine(Root, "service-connection.dat")
        End Get
    End Property

    Public Shared ReadOnly Property SupervisorStatusFile() As String
        Get
            Return Path.Combine(StatusFolder, "supervisor.json")
        End Get
    End Property

    ''' Persistent record of whether the service was configured with
    ''' --branch-only. It lives in the status folder, outside the bin folder.
    Public Shared ReadOnly Property BranchOnlyMarkFile() As String
        Get
            Return Path.Combine(StatusFolder, "branch-only.mark")
        End Get
    End Property

    ''' <summary>
    ''' Any error while checking counts as not marked.
    ''' </summary>
    Public Shared Function BranchOnlyMarked() As Boolean
        Try
            Return File.Exists(BranchOnlyMarkFile)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Errors are swallowed, so callers cannot tell whether the mark changed. An existing mark is
    ''' not rewritten.
    ''' </summary>
    Public Shared Sub SetBranchOnlyMark(ByVal marked As Boolean)
        Try
            If marked Then
                Directory.CreateDirectory(StatusFolder)
                If Not File.Exists(BranchOnlyMarkFile) Then
                    File.WriteAllText(BranchOnlyMarkFile, "branch-only", Encoding.ASCII)
                End If
            ElseIf File.Exists(BranchOnlyMarkFile) Then
                File.Delete(BranchOnlyMarkFile)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The key ignores case and surrounding whitespace: " shop " and "SHOP" give the same key. Null
    ''' is treated as empty. The first 8 bytes of SHA-256 become 16 uppercase hex characters with no
    ''' dashes. Changing any of this renames the company status files and stop events, so existing
    ''' files and running processes would no longer match.
    ''' </summary>
    Public Shared Function CompanyKey(ByVal database As String) As String
        Using sha As SHA256 = SHA256.Create()
            Dim hash() As Byte = sha.ComputeHash(Encoding.UTF8.GetBytes((If(database, String.Empty)).Trim().ToUpperInvariant()))
            Return BitConverter.ToString(hash, 0, 8).Replace("-", String.Empty)
        End Using
    End Function

    Public Shared Function CompanyStatusFile(ByVal database As String) As String
        Return Path.Combine(StatusFolder, "company-" & CompanyKey(database) & ".json")
    End Function

    ''' Off-site backup worker's state file in the status folder. Per-company
    ''' state lives in CompanyStatusFile.
    Public Shared Function OffsiteStateFile() As String
        Return Path.Combine(StatusFolder, "offsite-backup.json")
    End Function

    Public Shared Function StopEventName(ByVal database As String) As String
        ' The Global\ prefix puts the event in the global kernel namespace, so processes in other
        ' sessions can open it.
        Return "Global\VelratoService.Stop." & CompanyKey(database)
    End Function

    ''' Full path of the update lock file in the given installation root.
    Public Shared Function UpdateLockPath(ByVal installRoot As String) As String
        Return Path.Combine(installRoot, UpdateLockName)
    End Function

    ''' <summary>
    ''' Logging never throws, and failures are dropped silently. Timestamps use local time.
    ''' </summary>
    Public Shared Sub WriteLog(ByVal name As String, ByVal line As String)
        Try
            Directory.CreateDirectory(LogFolder)
            Dim logFile As String = Path.Combine(LogFolder, name & ".log")
            Dim info As New FileInfo(logFile)
            ' Above 2 MiB (2,097,152 bytes), the current log moves to ".1" and replaces the older
            ' one, so each name keeps at most two files.
            If info.Exists AndAlso info.Length > 2 * 1024 * 1024 Then
                Dim old As String = logFile & ".1"
                If File.Exists(old) Then File.Delete(old)
                File.Move(logFile, old)
            End If
            File.AppendAllText(logFile, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "  " & line & Environment.NewLine, Encoding.UTF8)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The data is written to a ".tmp" file first and then swapped in, so readers never see a
    ''' half-written file. File.Create overwrites a ".tmp" left over from an earlier failed write.
    ''' Errors are swallowed, so callers cannot tell whether the write happened.
    ''' </summary>
    Public Shared Sub WriteJson(Of T)(ByVal filePath As String, ByVal value As T)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(filePath))
            Dim temp As String = filePath & ".tmp"
            Using stream As FileStream = File.Create(temp)
                Dim serializer As New DataContractJsonSerializer(GetType(T))
                serializer.WriteObject(stream, value)
            End Using
            If File.Exists(filePath) Then
                ' No backup file is kept when an existing file is replaced.
                File.Replace(temp, filePath, Nothing)
            Else
                File.Move(temp, filePath)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing, unreadable, or holds another type.
    ''' </summary>
    Public Shared Function ReadJson(Of T As Class)(ByVal filePath As String) As T
        Try
            If Not File.Exists(filePath) Then Return Nothing
            ' Sharing ReadWrite and Delete lets a writer replace or delete the file while it is
            ' being read.
            Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                Dim serializer As New DataContractJsonSerializer(GetType(T))
                Return TryCast(serializer.ReadObject(stream), T)
            End Using
        Catch
            Return Nothing
        End Try
    End Function

End Class

''' <summary>
''' Per-company status file the supervisor writes into the status folder.
''' Records what the supervisor is doing with one company.
''' </summary>
<DataContract()> _
Public NotInheritable Class VelratoServiceCompanyStatus
    Dim _Database As String = String.Empty
    Dim _State As String = String.Empty
    Dim _Detail As String = String.Empty
    Dim _ProcessId As Integer
    Dim _UpdatedUtc As Date = Date.UtcNow
    <DataMember()> _
    Public Property Database() As String
        Get
            Return Me._Database
        End Get
        Set(ByVal value As String)
            Me._Database = value
        End Set
    End Property
    <DataMember()> _
    Public Property State() As String
        Get
            Return Me._State
        End Get
        Set(ByVal value As String)
            Me._State = value
        End Set
    End Property
    <DataMember()> _
    Public Property Detail() As String
        Get
            Return Me._Detail
        End Get
        Set(ByVal value As String)
            Me._Detail = value
        End Set
    End Property
    <DataMember()> _
    Public Property ProcessId() As Integer
        Get
            Return Me._ProcessId
        End Get
        Set(ByVal value As Integer)
            Me._ProcessId = value
        End Set
    End Property
    <DataMember()> _
    Public Property UpdatedUtc() As Date
        Get
            Return Me._UpdatedUtc
        End Get
        Set(ByVal value As Date)
            Me._UpdatedUtc = value
        End Set
    End Property
    ''' Workers currently active for this company, kept as a flat string.
    Dim _Workers As String = String.Empty
    <DataMember()> _
    Public Property Workers() As String
        Get
            Return Me._Workers
        End Get
        Set(ByVal value As String)
            Me._Workers = value
        End Set
    End Property
    ''' Time (UTC) of the last backup. Nothing when none was recorded.
    Dim _LastBackupUtc As Nullable(Of Date)
    <DataMember()> _
    Public Property LastBackupUtc() As Nullable(Of Date)
        Get
            Return Me._LastBackupUtc
        End Get
        Set(ByVal value As Nullable(Of Date))
            Me._LastBackupUtc = value
        End Set
    End Property
    Dim _LastBackupState As String = String.Empty
    <DataMember()> _
    Public Property LastBackupState() As String
        Get
            Return Me._LastBackupState
        End Get
        Set(ByVal value As String)
            Me._LastBackupState = value
        End Set
    End Property
    Dim _LastBackupFile As String = String.Empty
    <DataMember()> _
    Public Property LastBackupFile() As String
        Get
            Return Me._LastBackupFile
        End Get
        Set(ByVal value As String)
            Me._LastBackupFile = value
        End Set
    End Property
    Dim _SecondCopyState As String = String.Empty
    <DataMember()> _
    Public Property SecondCopyState() As String
        Get
            Return Me._SecondCopyState
        End Get
        Set(ByVal value As String)
            Me._SecondCopyState = value
        End Set
    End Property
End Class

''' Status file the supervisor writes about itself.
<DataContract()> _
Public NotInheritable Class VelratoServiceSupervisorStatus
    Dim _Version As String = String.Empty
    Dim _StartedUtc As Date = Date.UtcNow
    Dim _UpdatedUtc As Date = Date.UtcNow
    Dim _State As String = String.Empty
    Dim _InstallRoot As String = String.Empty
    ''' <summary>
    ''' A new status starts with an empty array, not Nothing.
    ''' </summary>
    Dim _Companies() As String = {}
    <DataMember()> _
    Public Property Version() As String
        Get
            Return Me._Version
        End Get
        Set(ByVal value As String)
            Me._Version = value
        End Set
    End Property
    <DataMember()> _
    Public Property StartedUtc() As Date
        Get
            Return Me._StartedUtc
        End Get
        Set(ByVal value As Date)
            Me._StartedUtc = value
        End Set
    End Property
    <DataMember()> _
    Public Property UpdatedUtc() As Date
        Get
            Return Me._UpdatedUtc
        End Get
        Set(ByVal value As Date)
            Me._UpdatedUtc = value
        End Set
    End Property
    <DataMember()> _
    Public Property State() As String
        Get
            Return Me._State
        End Get
        Set(ByVal value As String)
            Me._State = value
        End Set
    End Property
    <DataMember()> _
    Public Property InstallRoot() As String
        Get
            Return Me._InstallRoot
        End Get
        Set(ByVal value As String)
            Me._InstallRoot = value
        End Set
    End Property
    <DataMember()> _
    Public Property Companies() As String()
        Get
            Return Me._Companies
        End Get
        Set(ByVal value As String())
            Me._Companies = value
        End Set
    End Property
    ''' One short line describing what the Supervisor is doing with the
    ''' main device's power plan.
    Dim _PowerLine As String = String.Empty
    <DataMember()> _
    Public Property PowerLine() As String
        Get
            Return Me._PowerLine
        End Get
        Set(ByVal value As String)
            Me._PowerLine = value
        End Set
    End Property
End Class

''' <summary>
''' Decides the role a service-backed device plays from the --branch-only
''' flag. Pure decision logic, no file system access.
''' </summary>
Public NotInheritable Class VelratoServiceBranchPolicy

    Private Sub New()
    End Sub

    ''' Picks which of the three roles a service-backed device plays given the
    ''' service flags. A branch-only device without a local copy of the main
    ''' company gets Idle.
    Public Shared Function RoleFor(ByVal branchOnly As Boolean, _
        ByVal hasLocalCopy As Boolean) As VelratoServiceCompanyRole
        ' A device that is not branch-only is always Ordinary, whether or not it has a local copy.
        If Not branchOnly Then Return VelratoServiceCompanyRole.Ordinary
        Return If(hasLocalCopy, _
            VelratoServiceCompanyRole.LocalCopyOnly, _
            VelratoServiceCompanyRole.Idle)
    End Function

    ''' Whether --branch-only stays in effect after a configure. A former
    ''' branch main device always keeps it. A requested --branch-only is
    ''' kept on a first configure or when it was already set. Without the
    ''' request, a previous --branch-only is only dropped when the user
    ''' configuring is on the main device itself.
    Public Shared Function BranchOnlyAfterConfigure( _
        ByVal requested As Boolean, ByVal previousExisted As Boolean, _
        ByVal previousBranchOnly As Boolean, _
        ByVal configuringUserIsMainDevice As Boolean, _
        Optional ByVal previousWasOldBranchMain As Boolean = False) As Boolean
        ' This check comes first, so a former branch main device keeps --branch-only regardless of
        ' the request or the configuring user.
        If previousWasOldBranchMain Then Return True
        ' A request on a reconfigure of a device that was not branch-only is refused. For example,
        ' previousExisted=True and previousBranchOnly=False give False.
        If requested Then Return (Not previousExisted) OrElse previousBranchOnly
        ' For example, previousBranchOnly=True with a configuring user who is not the main device
        ' gives True. A device that was not branch-only before gives False.
        Return previousBranchOnly AndAlso (Not configuringUserIsMainDevice)
    End Function

    ''' True only when a previous configuration existed without
    ''' --branch-only and its company was the branch database.
    Public Shared Function OldBranchMainDevice( _
        ByVal previousExisted As Boolean, ByVal previousBranchOnly As Boolean, _
        ByVal previousCompanyIsBranchDatabase As Boolean) As Boolean
        ' For example, previousExisted=True, previousBranchOnly=False and a branch-database
        ' company give True. A first configure always gives False.
        If (Not previousExisted) OrElse previousBranchOnly Then Return False
        Return previousCompanyIsBranchDatabase
    End Function
End Class
