''' <summary>
''' Dashboard user control for stock documents, built on the shared transaction dashboard.
''' </summary>
Public Class UcWorkspaceStockDocumentsDashboard
    Inherits TelvaBex.UcWorkspaceTransactionDashboard

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
