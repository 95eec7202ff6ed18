''' <summary>
''' Dashboard user control for manufacturing, built on the shared transaction dashboard.
''' </summary>
Public Class UcWorkspaceManufacturingDashboard
    Inherits TelvaBex.UcWorkspaceTransactionDashboard

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
