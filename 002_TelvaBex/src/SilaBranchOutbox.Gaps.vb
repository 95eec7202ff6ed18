' Closure state of the release note (ecg): the branch's offline store and the released family.
Partial Public NotInheritable Class SilaBranchOutbox

    Friend NotInheritable Class ecf
        Public ansc As VelratoOfflineStore
        Public ansd As String
    End Class

End Class
