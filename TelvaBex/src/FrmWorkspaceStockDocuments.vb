''' <summary>
''' The stock-documents workspace: the sales workspace form with the stock-document profile.
''' Commands Nothing keeps the profile's own document commands.
''' </summary>
Partial Public Class FrmWorkspaceStockDocuments
    Inherits FrmWorkspaceSales

    Public Sub New(moduleDefinition As VelratoWorkspaceModuleDefinition, commands As List(Of SilaWorkspaceRibbonCommand), moduleTitle As String)
        MyBase.New()
        InitializeComponent()
        InvoiceProfile = VelratoWorkspaceInvoiceProfile.CreateStockDocuments()
        Me.ModuleDefinition = moduleDefinition
        WorkspaceRibbonCommands = commands
        CanViewAmounts = VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
        If Not String.IsNullOrWhiteSpace(moduleTitle) Then Text = moduleTitle
    End Sub
End Class
