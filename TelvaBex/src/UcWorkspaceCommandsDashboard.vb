' Module dashboard subclass whose only behaviour is building its components when constructed.
Partial Public Class UcWorkspaceCommandsDashboard
    Inherits UcWorkspaceModuleDashboard

    Public Sub New()
        InitializeComponent()

    End Sub

End Class
