' Two workspace dashboards built on a shared module dashboard base, where the branches dashboard
' adds a choice of analysis dimension. Four check buttons set a dimension key, which is copied
' into the dashboard context whenever the base enriches it, and each new choice requests a reload.
' When amounts are hidden, the three amount buttons disappear and the dimension falls back to
' Documents.
Imports DevExpress.XtraEditors

Partial Public Class UcWorkspaceBranchesDashboard
    Inherits UcWorkspaceModuleDashboard

    Private _analysisDimension As String = "Profit"
    ''' <summary>
    ''' Stays False until InitializeComponent finishes, so checked events raised while the designer
    ''' sets up the buttons never trigger a reload.
    ''' </summary>
    Private _analysisDimensionReady As Boolean

    Public Sub New()
        InitializeComponent()
        _analysisDimensionReady = True
    End Sub

    Protected Overrides Sub EnrichContext(context As VelratoWorkspaceModuleDashboardContext)
        MyBase.EnrichContext(context)
        If context IsNot Nothing Then
            context.AnalysisDimensionKey = _analysisDimension
        End If
    End Sub

    Protected Overrides Sub OnAmountsVisibilityChanged(canViewAmounts As Boolean)
        MyBase.OnAmountsVisibilityChanged(canViewAmounts)
        ' Clearing the flag mutes the handler, so forcing Documents below sets the key directly
        ' instead of requesting another reload.
        _analysisDimensionReady = False
        btnAnalysisProfit.Visible = canViewAmounts
        btnAnalysisRevenue.Visible = canViewAmounts
        btnAnalysisShare.Visible = canViewAmounts
        If Not canViewAmounts Then
            btnAnalysisDocuments.Checked = True
            _analysisDimension = "Documents"
        End If
        _analysisDimensionReady = True
    End Sub

    Private Sub AnalysisDimension_CheckedChanged(sender As Object, e As EventArgs) Handles btnAnalysisProfit.CheckedChanged, btnAnalysisRevenue.CheckedChanged, btnAnalysisShare.CheckedChanged, btnAnalysisDocuments.CheckedChanged
        If Not _analysisDimensionReady Then Return
        Dim selectedButton As CheckButton = TryCast(sender, CheckButton)
        ' Unchecking the previously selected button raises the same event, so only the newly
        ' checked button is acted on.
        If selectedButton Is Nothing OrElse Not selectedButton.Checked Then Return
        If selectedButton Is btnAnalysisRevenue Then
            _analysisDimension = "Revenue"
        ElseIf selectedButton Is btnAnalysisShare Then
            _analysisDimension = "Share"
        ElseIf selectedButton Is btnAnalysisDocuments Then
            _analysisDimension = "Documents"
        Else
            _analysisDimension = "Profit"
        End If
        RequestDashboardReload(True)
    End Sub
End Class

Partial Public Class UcWorkspacePayrollDashboard
    Inherits UcWorkspaceModuleDashboard

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
