''' <summary>
''' Dashboard user control for invoices, built on the shared transaction dashboard.
''' </summary>
Public Class UcWorkspaceInvoicesDashboard
    Inherits TelvaBex.UcWorkspaceTransactionDashboard

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
