''' <summary>
''' Captions, columns, colors and metric keys all come from InitializeComponent.
''' </summary>
Public Class UcWorkspaceFixedAssetsDashboard
    Inherits UcWorkspaceModuleDashboard

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class
