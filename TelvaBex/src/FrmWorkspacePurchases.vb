''' <summary>
''' The purchases workspace: the sales workspace form with the purchases invoice profile.
''' Commands Nothing keeps the profile's own document commands.
''' </summary>
Partial Public Class FrmWorkspacePurchases
    Inherits FrmWorkspaceSales

    Public Sub New(moduleDefinition As VelratoWorkspaceModuleDefinition, commands As List(Of SilaWorkspaceRibbonCommand), moduleTitle As String)
        MyBase.New()
        InitializeComponent()
        InvoiceProfile = VelratoWorkspaceInvoiceProfile.CreatePurchases()
        Me.ModuleDefinition = moduleDefinition
        WorkspaceRibbonCommands = commands
        CanViewAmounts = VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
        If Not String.IsNullOrWhiteSpace(moduleTitle) Then Text = moduleTitle
    End Sub
End Class
