' Constructors the main form's module openers call: the catalog module, its ribbon commands and the title.
Partial Public Class FrmWorkspaceInventory

    Public Sub New(catalogModule As VelratoWorkspaceModuleDefinition, commands As List(Of SilaWorkspaceRibbonCommand), title As String)
        Me.New()
        ModuleDefinition = catalogModule
        WorkspaceRibbonCommands = commands
        If Not String.IsNullOrWhiteSpace(title) Then Text = title
    End Sub
End Class
