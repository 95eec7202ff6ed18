Imports System.Runtime.InteropServices

''' <summary>
''' Outcome of the mailbox snapshot maker. Status is a token (default 'failed'); CipherPath
''' the output file, ManifestBytes its manifest, PlainSize / CipherSize the byte counts,
''' Detail the text shown for it, Coverage the per-device coverage rows.
''' </summary>
Public NotInheritable Class VelratoBranchMailboxSnapshotMade

    ''' <summary>
    ''' Stays "failed" until the maker sets another token.
    ''' </summary>
    Public Property Status As String = "failed"

    Public Property CipherPath As String = String.Empty

    Public Property ManifestBytes As Byte()

    Public Property SnapshotId As Guid

    Public Property BackupFinishedUtc As DateTime

    Public Property PlainSize As Long

    Public Property CipherSize As Long

    Public Property Detail As String = String.Empty

    ''' <summary>
    ''' Created with the object and has no setter, so callers add rows to it rather than replace it.
    ''' </summary>
    Public ReadOnly Property Coverage As List(Of SilaBranchSnapshotCoverage) =
        New List(Of SilaBranchSnapshotCoverage)()

End Class
