''' <summary>
''' Three calls: Lend and Return against a company connection string by branch id, and
''' AfterBranchRestore against a branch connection string.
''' </summary>
Public Interface ISilaBranchBookLoan
    Sub Lend(ByVal companyConnectionString As String, ByVal branchId As Long, ByVal branchName As String)
    Sub [Return](ByVal companyConnectionString As String, ByVal branchId As Long)
    Sub AfterBranchRestore(ByVal branchConnectionString As String, ByVal branchId As Long)
End Interface
