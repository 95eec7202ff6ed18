''' <summary>
''' Dashboard user control for journals, built on the shared transaction dashboard.
''' </summary>
Public Class UcWorkspaceJournalsDashboard
    Inherits TelvaBex.UcWorkspaceTransactionDashboard

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
