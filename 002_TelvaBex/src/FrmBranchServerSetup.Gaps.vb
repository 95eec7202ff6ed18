' Closure state of the link steps (fba): the form, the password the profile is saved with and the registry key.
Partial Public Class FrmBranchServerSetup

    Friend NotInheritable Class fay
        Public atea As FrmBranchServerSetup
        Public atdv As String
        Public atdz As String
    End Class

End Class
