Public Interface ISilaBranchOutboxGate
    ''' <summary>
    ''' Returns a VelratoBranchRefreshSafety value rather than a plain Boolean.
    ''' </summary>
    Function IsSafeToRefresh(ByVal branchConnectionString As String) As VelratoBranchRefreshSafety
End Interface
