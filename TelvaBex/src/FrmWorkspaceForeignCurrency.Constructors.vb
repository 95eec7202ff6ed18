' Constructors the main form's module openers call: the catalog module, its ribbon commands and the title.
Partial Public Class FrmWorkspaceForeignCurrency

    Public Sub New(catalogModule As VelratoWorkspaceModuleDefinition)
        Me.New()
        ModuleDefinition = catalogModule
    End Sub
End Class
