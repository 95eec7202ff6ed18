' Constructors the main form's module openers call: the catalog module, its ribbon commands and the title.
Partial Public Class FrmWorkspaceSales

    Public Sub New(catalogModule As VelratoWorkspaceModuleDefinition, commands As List(Of SilaWorkspaceRibbonCommand), title As String)
        Me.New()
        ModuleDefinition = catalogModule
        WorkspaceRibbonCommands = commands
        If Not String.IsNullOrWhiteSpace(title) Then Text = title
    End Sub

    ' The orders tab needs the order workflow on for this side and access to its tracking command.
    Private Shared Function CanUserOpenOrders(isPurchases As Boolean) As Boolean
        Dim settings = VelratoOrderWorkflowSettings.Current(Nothing)
        Return settings.Enabled AndAlso settings.SideEnabled(isPurchases) AndAlso
               VelratoWorkspaceAuthorizationService.CanCurrentUserStartResource(If(isPurchases, "BarOrderTrackingShra", "BarOrderTrackingPay"))
    End Function
End Class
