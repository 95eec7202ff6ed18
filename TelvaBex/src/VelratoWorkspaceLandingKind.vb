''' <summary>What a workspace module shows first; CommandHub unless the module sets a dashboard.</summary>
Public Enum VelratoWorkspaceLandingKind
    CommandHub
    OperationalDashboard
    InvoiceDashboard
    ReceiptDashboard
End Enum
