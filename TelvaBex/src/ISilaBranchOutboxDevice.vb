''' <summary>
''' Single EnsureOutboxDevice call taking a branch connection string.
''' </summary>
Public Interface ISilaBranchOutboxDevice
    Sub EnsureOutboxDevice(ByVal branchConnectionString As String)
End Interface
