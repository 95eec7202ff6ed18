Public NotInheritable Class VelratoServiceBranchPolicy

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A setting that is not branch-only is always Ordinary. With branch-only on, a local copy
    ''' makes this machine LocalCopyOnly (the main device), and without one it is Idle.
    ''' </summary>
    Public Shared Function RoleFor(branchOnly As Boolean, hasLocalCopy As Boolean) As VelratoServiceCompanyRole
        If Not branchOnly Then Return VelratoServiceCompanyRole.Ordinary
        Return If(hasLocalCopy, VelratoServiceCompanyRole.LocalCopyOnly, VelratoServiceCompanyRole.Idle)
    End Function

    Public Shared Function BranchOnlyAfterConfigure(requested As Boolean, previousExisted As Boolean,
                                                    previousBranchOnly As Boolean,
                                                    configuringUserIsMainDevice As Boolean,
                                                    Optional previousWasOldBranchMain As Boolean = False) As Boolean
        ' A machine that was an old branch main device stays branch-only, whatever is requested.
        If previousWasOldBranchMain Then Return True
        If requested Then
            ' A request turns branch-only on only for a first configuration. Otherwise the
            ' previous value stands.
            Return If(Not previousExisted, True, previousBranchOnly)
        End If
        ' Without a request, branch-only is kept only when the configuring user is not the main
        ' device.
        Return previousBranchOnly AndAlso Not configuringUserIsMainDevice
    End Function

    Public Shared Function OldBranchMainDevice(previousExisted As Boolean, previousBranchOnly As Boolean,
                                               previousCompanyIsBranchDatabase As Boolean) As Boolean
        Return previousExisted AndAlso Not previousBranchOnly AndAlso previousCompanyIsBranchDatabase
    End Function

End Class
