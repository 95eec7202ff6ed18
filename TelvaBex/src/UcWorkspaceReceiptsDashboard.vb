''' <summary>
''' Dashboard user control for receipts, built on the shared transaction dashboard.
''' </summary>
Public Class UcWorkspaceReceiptsDashboard
    Inherits TelvaBex.UcWorkspaceTransactionDashboard

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
