' Keeps the dashboard's analysis dimension in step with three check buttons and copies it into
' each dashboard context. A newly checked button sets the dimension and requests a reload. When
' amounts are hidden, the two amount-based buttons are hidden and the dimension falls back to
' "State".
Imports System.Windows.Forms

''' <summary>Projects dashboard — period amounts plus lifetime budget consumption.</summary>
Public Class UcWorkspaceProjectsDashboard
    Inherits UcWorkspaceModuleDashboard

    Private _analysisDimension As String = "State"
    ''' <summary>
    ''' Stays false until InitializeComponent finishes and while visibility changes force a button,
    ''' so the handler skips those check changes and requests no reload.
    ''' </summary>
    Private _analysisDimensionReady As Boolean

    Public Sub New()
        InitializeComponent()
        _analysisDimensionReady = True
    End Sub

    Protected Overrides Sub EnrichContext(context As VelratoWorkspaceModuleDashboardContext)
        MyBase.EnrichContext(context)
        If context Is Nothing Then Return
        context.AnalysisDimensionKey = _analysisDimension
    End Sub

    Protected Overrides Sub OnAmountsVisibilityChanged(canViewAmounts As Boolean)
        MyBase.OnAmountsVisibilityChanged(canViewAmounts)
        _analysisDimensionReady = False
        btnAnalysisTopProfit.Visible = canViewAmounts
        btnAnalysisCustomer.Visible = canViewAmounts
        If Not canViewAmounts Then
            btnAnalysisState.Checked = True
            ' The field is set here directly because the handler is suppressed.
            _analysisDimension = "State"
        End If
        _analysisDimensionReady = True
    End Sub

    Private Sub AnalysisDimension_CheckedChanged(sender As Object, e As EventArgs) Handles _
        btnAnalysisState.CheckedChanged, btnAnalysisTopProfit.CheckedChanged, btnAnalysisCustomer.CheckedChanged
        If Not _analysisDimensionReady Then Return
        Dim t = TryCast(sender, DevExpress.XtraEditors.CheckButton)
        ' An unchecked button is ignored, so only a button turning checked sets the dimension and
        ' reloads.
        If t Is Nothing OrElse Not t.Checked Then Return
        If t Is btnAnalysisTopProfit Then
            _analysisDimension = "TopProfit"
        ElseIf t Is btnAnalysisCustomer Then
            _analysisDimension = "Customer"
        Else
            _analysisDimension = "State"
        End If
        RequestDashboardReload(True)
    End Sub
End Class
