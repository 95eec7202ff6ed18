''' <summary>
''' Pairs a SilaBranchLocalProfile with a CopyReachable flag and holds no behaviour.
''' </summary>
Public NotInheritable Class VelratoBranchDirectOpen
    Public Property Profile As SilaBranchLocalProfile
    Public Property CopyReachable As Boolean
End Class
