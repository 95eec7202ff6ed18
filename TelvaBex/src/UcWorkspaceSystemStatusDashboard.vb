''' <summary>
''' Its constructor only calls InitializeComponent to set up the component.
''' </summary>
Public Class UcWorkspaceSystemStatusDashboard

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
