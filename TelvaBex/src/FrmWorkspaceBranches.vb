''' <summary>
''' Adds no members, so it behaves exactly as FrmWorkspaceModuleHub under its own type.
''' </summary>
Public Class FrmWorkspaceBranches
    Inherits FrmWorkspaceModuleHub

End Class
