' Holds a shared, process-wide set of four replaceable service implementations, plus plain data
' carriers for backup metadata, seed tickets, and the options and results of copy and seed
' operations. EnsureComposed fills in each service property that is still Nothing with a default
' implementation, or replaces all four when asked; until then or an explicit assignment, each
' property reads as Nothing. Every String property on the data classes starts as an empty string
' and every list starts as a new empty instance, so readers see empty values rather than Nothing
' for those members.
Imports System.Collections.Generic

Public NotInheritable Class SilaBranchServerHooks
    ''' <summary>
    ''' The private constructor blocks instantiation, since all state and behavior live in shared
    ''' members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Assigning any of these shared properties swaps the implementation for all code that reads it
    ''' afterwards.
    ''' </summary>
    Public Shared Property Guards As ISilaBranchGuards
    Public Shared Property OutboxDevice As ISilaBranchOutboxDevice
    Public Shared Property OutboxGate As ISilaBranchOutboxGate
    Public Shared Property BookLoan As ISilaBranchBookLoan

    ''' <summary>
    ''' With replace False, only unset properties get defaults, so a caller that assigned Guards
    ''' beforehand keeps it and only the other three are created; with replace True, all four are
    ''' overwritten, including ones assigned earlier.
    ''' </summary>
    Public Shared Sub EnsureComposed(Optional replace As Boolean = False)
        If replace OrElse Guards Is Nothing Then Guards = New SilaBranchModeGuards()
        If replace OrElse OutboxGate Is Nothing Then OutboxGate = New SilaBranchOutboxGate()
        If replace OrElse OutboxDevice Is Nothing Then OutboxDevice = New VelratoBranchOutboxDevice()
        If replace OrElse BookLoan Is Nothing Then BookLoan = New SilaBranchBookLoan()
    End Sub
End Class

Public NotInheritable Class SilaBranchBackupFile
    Public Sub New()
        LogicalName = String.Empty
    End Sub

    Public Property LogicalName As String
    Public Property IsLog As Boolean
    Public Property SizeBytes As Long
End Class

Public NotInheritable Class SilaBranchBackupInfo
    Public Sub New()
        DatabaseName = String.Empty
        ' Position starts at 1 instead of the Integer default of 0.
        Position = 1
        Files = New List(Of SilaBranchBackupFile)
    End Sub

    Public Property DatabaseName As String
    Public Property FinishedLocal As Date
    Public Property SqlMajor As Integer
    Public Property ServerMajor As Integer
    Public Property Position As Integer
    Public Property HasChecksums As Boolean
    Public Property Compressed As Boolean
    Public Property BackupSizeBytes As Long
    ''' <summary>
    ''' The list reference cannot be reassigned, but callers add and remove entries on it directly.
    ''' </summary>
    Public ReadOnly Property Files As List(Of SilaBranchBackupFile)
    ''' <summary>
    ''' This is recomputed on each read from the current Files, independent of BackupSizeBytes; for
    ''' example, files of 100 and 250 bytes give 350, and an empty list gives 0.
    ''' </summary>
    Public ReadOnly Property RestoredBytes As Long
        Get
            Return Files.Sum(Function(f) f.SizeBytes)
        End Get
    End Property
End Class

Public NotInheritable Class SilaBranchSeedTicket
    Public Sub New()
        BranchName = String.Empty
        DatabaseName = String.Empty
        CompanyName = String.Empty
        ProgramVersion = String.Empty
    End Sub

    Public Property SeedId As Guid
    Public Property BranchID As Long
    Public Property BranchName As String
    Public Property DatabaseName As String
    Public Property CompanyName As String
    Public Property HasIdentityColumns As Boolean
    ''' <summary>
    ''' These nullable Guids let an unset value be told apart from Guid.Empty; each starts as
    ''' Nothing.
    ''' </summary>
    Public Property BusinessId As Guid?
    Public Property AssociationId As Guid?
    Public Property GroupedRequired As Boolean
    Public Property AssociatedFromBusinessId As Guid?
    Public Property RequestedUtc As Date
    Public Property UtcOffsetMinutes As Integer
    Public Property ProgramVersion As String
End Class

Public NotInheritable Class SilaBranchCopyOptions
    Public Sub New()
        CompanyConnectionString = String.Empty
        RegistryDatabase = String.Empty
        BranchName = String.Empty
        DestinationFile = String.Empty
        WorkFolder = String.Empty
        ProgramVersion = String.Empty
        MadeByName = String.Empty
    End Sub

    Public Property CompanyConnectionString As String
    Public Property RegistryDatabase As String
    Public Property BranchID As Long
    Public Property BranchName As String
    Public Property DestinationFile As String
    Public Property WorkFolder As String
    Public Property ProgramVersion As String
    Public Property MadeByUser As Long
    Public Property MadeByName As String
    ''' <summary>
    ''' Progress has no default, so it stays Nothing unless a caller assigns a callback.
    ''' </summary>
    Public Property Progress As Action(Of String)
End Class

Public NotInheritable Class SilaBranchCopyResult
    Public Sub New()
        Message = String.Empty
        Detail = String.Empty
        FilePath = String.Empty
        LinkLogin = String.Empty
    End Sub

    Public Property Ok As Boolean
    Public Property Message As String
    Public Property Detail As String
    Public Property FilePath As String
    Public Property SeedId As Guid
    Public Property FinishedUtc As Date
    Public Property Compressed As Boolean
    Public Property SizeBytes As Long
    Public Property Seconds As Double
    Public Property LinkReady As Boolean
    Public Property LinkLogin As String
End Class

Public NotInheritable Class SilaBranchSeedOptions
    Public Sub New()
        ServerConnectionString = String.Empty
        BackupPath = String.Empty
        ExtraBackupPaths = New List(Of String)
        TargetDatabase = String.Empty
        RegistryDatabase = String.Empty
        LoginName = String.Empty
        LoginPassword = String.Empty
        ProgramVersion = String.Empty
        RollbackFolder = String.Empty
        SecondBackupPath = String.Empty
    End Sub

    Public Property ServerConnectionString As String
    Public Property BackupPath As String
    ''' <summary>
    ''' Only the list contents can change; the reference set in the constructor stays fixed.
    ''' </summary>
    Public ReadOnly Property ExtraBackupPaths As List(Of String)
    Public Property TargetDatabase As String
    Public Property RegistryDatabase As String
    Public Property LoginName As String
    Public Property LoginPassword As String
    Public Property ProgramVersion As String
    Public Property RollbackFolder As String
    Public Property SecondBackupPath As String
    Public Property SelfProcessId As Integer
    Public Property SkipCheckDb As Boolean
    ''' <summary>
    ''' Like the copy options, this callback is Nothing unless assigned.
    ''' </summary>
    Public Property Progress As Action(Of String)
    Public Property MailboxSnapshot As Boolean
    Public Property MailboxBranchID As Long
End Class

Public NotInheritable Class SilaBranchSeedResult
    Public Sub New()
        ' Code starts as Failed and Ok defaults to False, so a result returned before either is
        ' set reports failure rather than success.
        Code = SilaBranchSeedCode.Failed
        Message = String.Empty
        Detail = String.Empty
        Database = String.Empty
        OpenHosts = New List(Of String)
        RollbackBackupPath = String.Empty
        RemovedRollbackPath = String.Empty
        RollbackNote = String.Empty
        Timings = New List(Of String)
    End Sub

    Public Property Ok As Boolean
    Public Property Code As SilaBranchSeedCode
    Public Property Message As String
    Public Property Detail As String
    Public Property Database As String
    ''' <summary>
    ''' Row has no default and remains Nothing until assigned.
    ''' </summary>
    Public Property Row As VelratoBranchServerRow
    Public Property PendingCount As Long
    ''' <summary>
    ''' OpenHosts and Timings are fixed list instances that are filled in place, so reading them
    ''' never yields Nothing.
    ''' </summary>
    Public ReadOnly Property OpenHosts As List(Of String)
    Public Property RollbackBackupPath As String
    Public Property RemovedRollbackPath As String
    Public Property RollbackNote As String
    Public Property SecondBackupMissing As Boolean
    Public Property Seconds As Double
    Public ReadOnly Property Timings As List(Of String)
End Class
