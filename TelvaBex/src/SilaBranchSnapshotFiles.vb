''' <summary>
''' Carry sizes and SHA-256 hashes of plain and encrypted snapshot files; a decrypt result reports
''' "io" until another status is set.
''' </summary>
Public NotInheritable Class SilaBranchSnapshotDecryptResult
    Public Status As String = "io"
    Public PlainSize As Long
    Public PlainSha256 As String = String.Empty
End Class

Public NotInheritable Class SilaBranchSnapshotFileInfo
    Public PlainSize As Long
    Public PlainSha256 As String
    Public CipherSize As Long
    Public CipherSha256 As String
End Class
