' Module dashboard subclass whose only behaviour is building its components when constructed.
Partial Public Class UcWorkspaceHospitalDashboard
    Inherits UcWorkspaceModuleDashboard

    Public Sub New()
        InitializeComponent()

    End Sub

End Class
