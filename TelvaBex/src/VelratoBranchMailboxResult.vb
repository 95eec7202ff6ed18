''' <summary>
''' Mutable, sealed holder of result values whose defaults mean nothing has happened yet: status
''' "off", wait code Failed, empty text, zero counts, no snapshot time.
''' </summary>
Public NotInheritable Class VelratoBranchMailboxResult
    Public Property Status As String = "off"
    Public Property Uploaded As Integer
    Public Property InCloud As Long
    Public Property Applied As Integer
    Public Property Refreshed As Boolean
    Public Property WaitCode As SilaBranchSeedCode = SilaBranchSeedCode.Failed
    Public Property SnapshotUtc As Date?
    Public Property Line As String = String.Empty
    Public Property Detail As String = String.Empty
End Class
