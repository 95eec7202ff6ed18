''' <summary>
''' Single EnsureGuards call taking a branch connection string.
''' </summary>
Public Interface ISilaBranchGuards
    Sub EnsureGuards(ByVal branchConnectionString As String)
End Interface
