Public Interface ISilaBranchOutboxGate
    ''' <summary>
    ''' Returns a SilaBranchRefreshSafety value rather than a plain Boolean.
    ''' </summary>
    Function IsSafeToRefresh(ByVal branchConnectionString As String) As VelratoBranchRefreshSafety
End Interface
