' The module's own hub form: the main form opens a catalog module through CreateForm and finds its tab by RootForm.
Partial Public NotInheritable Class VelratoWorkspaceModuleDefinition

    ''' <summary>The hub form last created for this module, or Nothing.</summary>
    Public Property RootForm As Form

    Public Function CreateForm() As Form
        Dim hub As New FrmWorkspaceModuleHub() With {.ModuleDefinition = Me, .Text = Caption}
        RootForm = hub
        Return hub
    End Function
End Class
