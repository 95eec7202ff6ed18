''' <summary>
''' Describe a branch snapshot: a read result whose status stays "bad_format" unless set, and a
''' manifest holding sizes and hashes of the plain and encrypted file, per-device coverage and
''' per-device wrapped keys.
''' </summary>
Public NotInheritable Class SilaBranchSnapshotManifestRead
    Public Status As String = "bad_format"
    Public Manifest As SilaBranchSnapshotManifest
End Class

''' <summary>Versioned branch snapshot manifest.</summary>
Public NotInheritable Class SilaBranchSnapshotManifest
    Public Version As Integer = 1
    Public SnapshotId As Guid
    Public MailboxId As String
    Public CreatedUtc As DateTime
    Public BackupFinishedUtc As DateTime
    Public SqlMajor As Integer
    Public ProgramVersion As String
    Public PlainSize As Long
    Public PlainSha256 As String
    Public CipherSize As Long
    Public CipherSha256 As String
    ''' <summary>
    ''' Coverage and Keys are created with the manifest and cannot be replaced, only filled, so they
    ''' are never Nothing.
    ''' </summary>
    Public ReadOnly Coverage As New List(Of SilaBranchSnapshotCoverage)
    Public ReadOnly Keys As New List(Of SilaBranchSnapshotKey)
End Class

Public NotInheritable Class SilaBranchSnapshotCoverage
    Public DeviceKey As Guid
    Public SettledThroughSeq As Long
End Class

Public NotInheritable Class SilaBranchSnapshotKey
    Public DeviceKey As Guid
    Public Wrapped As String
End Class
