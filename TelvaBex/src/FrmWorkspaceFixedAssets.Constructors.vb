' Constructors the main form's module openers call: the catalog module, its ribbon commands and the title.
Partial Public Class FrmWorkspaceFixedAssets

    Public Sub New()
    End Sub

    Public Sub New(catalogModule As VelratoWorkspaceModuleDefinition)
        ModuleDefinition = catalogModule
    End Sub
End Class
