''' <summary>
''' Defines nothing of its own; every behaviour is inherited unchanged from FrmWorkspaceModuleHub.
''' </summary>
Public Class FrmWorkspaceProjects
    Inherits FrmWorkspaceModuleHub

End Class
