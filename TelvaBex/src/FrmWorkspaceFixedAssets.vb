''' <summary>
''' Declares no members, so all of its behaviour comes unchanged from FrmWorkspaceModuleHub.
''' </summary>
Public Class FrmWorkspaceFixedAssets
    Inherits FrmWorkspaceModuleHub

End Class
