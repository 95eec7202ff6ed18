' Declares the movement grid, pager and analytics fields of a dashboard user control, and keeps
' its layout in step with the theme and the control's size. The constructor builds the designer
' controls, then creates the first-load placeholder and applies the theme and both layouts. Later
' theme changes and resizes run the same layout steps again. The analytics table switches between
' a side-by-side and a stacked arrangement, and all pixel sizes are scaled for the monitor's DPI.
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils.Layout
Imports DevExpress.XtraLayout
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid
Imports XtraGridView = DevExpress.XtraGrid.Views.Grid.GridView

Partial Public Class UcWorkspaceTransactionDashboard
    Inherits DevExpress.XtraEditors.XtraUserControl

    Protected Friend WithEvents lblSecondaryAccountsTitle As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents pnlMovement As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents gcMovement As GridControl
    Protected Friend WithEvents gvMovement As XtraGridView
    Protected Friend WithEvents colMovementRecordID As GridColumn
    Protected Friend WithEvents colMovementSheetID As GridColumn
    Protected Friend WithEvents colMovementBaseType As GridColumn
    Protected Friend WithEvents colMovementNo As GridColumn
    Protected Friend WithEvents colMovementDate As GridColumn
    Protected Friend WithEvents colMovementSheet As GridColumn
    Protected Friend WithEvents colMovementPrimaryAccount As GridColumn
    Protected Friend WithEvents colMovementSecondaryAccount As GridColumn
    Protected Friend WithEvents colMovementAmount As GridColumn
    Protected Friend WithEvents colMovementSecondaryAmount As GridColumn
    Protected Friend WithEvents colMovementStatus As GridColumn
    Protected Friend WithEvents colMovementProject As GridColumn
    Protected Friend WithEvents pnlMovementHeader As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents lblMovementTitle As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents pnlPager As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents pagerTable As TablePanel
    Protected Friend WithEvents lblRowsInfo As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents flowPager As System.Windows.Forms.FlowLayoutPanel
    Protected Friend WithEvents btnFirst As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents btnPrevious As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents btnNext As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents btnLast As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents lblPageInfo As DevExpress.XtraEditors.LabelControl

    Private _mode As VelratoWorkspaceDashboardMode = VelratoWorkspaceDashboardMode.Sales
    Private _canViewAmounts As Boolean = True
    ''' <summary>
    ''' Paging starts on page 1 of 1, so the pager has a valid range before any data is bound.
    ''' </summary>
    Private _currentPage As Integer = 1
    Private _totalPages As Integer = 1
    Private _drilldownKey As String = String.Empty
    Private _drilldownValue As String = String.Empty
    Private _movementColumnDefinitions As New List(Of SilaWorkspaceGridColumnDefinition)()
    Private _metricSlotKeys As String = String.Empty
    Private _accessState As SilaWorkspaceDashboardAccessState = SilaWorkspaceDashboardAccessState.Allowed
    Private _accessMessage As String = String.Empty
    Private _invoiceAnalysisDimension As VelratoWorkspaceInvoiceAnalysisDimension = VelratoWorkspaceInvoiceAnalysisDimension.Daily
    ''' <summary>
    ''' Default member and key used by the trend chart and its drilldown.
    ''' </summary>
    Private _trendArgumentMember As String = "TrendArgument"
    Private _trendDrilldownKey As String = "DocumentDate"

    Public Sub New()
        InitializeComponent()
        _firstLoad = New SilaWorkspaceFirstLoadPlaceholder(Me)
        ' Re-applies the theme whenever the global DevExpress skin or style changes.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
        ApplyMetricStripLayout()
        ApplyResponsiveAnalyticsLayout()
    End Sub

    Public Sub ShowFirstLoadPreparing()
        ' The placeholder only shows while no analytics content has been bound; after that the
        ' call does nothing.
        If Not _hasBoundAnalyticsContent Then _firstLoad.ShowPreparing()
    End Sub

    Public Sub ShowFirstLoadOnDemand(reason As String)
        If Not _hasBoundAnalyticsContent Then _firstLoad.ShowOnDemand(reason)
    End Sub

    Private Sub HideFirstLoadPresentation()
        ' The flag is set before hiding, so later requests to show the placeholder are ignored.
        _hasBoundAnalyticsContent = True
        _firstLoad.Hide()
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    Private Sub UcWorkspaceTransactionDashboard_SizeChanged(sender As Object, e As EventArgs) Handles MyBase.SizeChanged
        ' Both layouts depend on width, so every resize re-runs both.
        ApplyMetricStripLayout()
        ApplyResponsiveAnalyticsLayout()
    End Sub

    Private Sub ApplyMetricStripLayout()
        VelratoWorkspaceMetricStripLayoutPolicy.Apply(kpiTable, kpiFlowGroup, GetMetricLayoutItems())
    End Sub

    Private Sub ApplyResponsiveAnalyticsLayout()
        ' The code below indexes two columns and two rows, so a smaller table is left alone.
        If analyticsTable Is Nothing OrElse analyticsTable.Columns.Count < 2 OrElse analyticsTable.Rows.Count < 2 Then Return

        ' A width of zero, as before the control is first sized, counts as wide. Example: at 144
        ' DPI the narrow threshold is scaled by 1.5 before the comparison.
        Dim stacked As Boolean = ClientSize.Width > 0 AndAlso ClientSize.Width < ScaleLogical(NarrowAnalyticsWidth)
        ' Skips the rebuild when the mode has not changed, but a table with no height yet still
        ' gets its first layout.
        If _analyticsStacked = stacked AndAlso analyticsTable.Height > 0 Then Return

        _analyticsStacked = stacked
        ' Layout is suspended so the steps below cause one relayout, and the Finally block resumes
        ' it even if a step throws.
        analyticsTable.SuspendLayout()
        Try
            analyticsTable.Columns(0).Visible = True
            analyticsTable.Rows(0).Visible = True
            If stacked Then
                ' Stacked: the chart fills the single column in the top row (58) and top accounts
                ' sit in the row below (42); the second column is hidden.
                analyticsTable.Columns(0).Width = 100.0F
                analyticsTable.Columns(1).Visible = False
                analyticsTable.Rows(0).Height = 58.0F
                analyticsTable.Rows(1).Visible = True
                analyticsTable.Rows(1).Height = 42.0F
                analyticsTable.SetColumn(pnlChart, 0)
                analyticsTable.SetRow(pnlChart, 0)
                analyticsTable.SetColumn(pnlTopAccounts, 0)
                analyticsTable.SetRow(pnlTopAccounts, 1)
                analyticsTable.Height = ScaleLogical(StackedAnalyticsHeight)
            Else
                ' Wide: the chart takes the left column (58) and top accounts the right (42) in
                ' one row; the second row is hidden.
                analyticsTable.Columns(0).Width = 58.0F
                analyticsTable.Columns(1).Visible = True
                analyticsTable.Columns(1).Width = 42.0F
                analyticsTable.Rows(0).Height = 100.0F
                analyticsTable.Rows(1).Visible = False
                analyticsTable.SetColumn(pnlChart, 0)
                analyticsTable.SetRow(pnlChart, 0)
                analyticsTable.SetColumn(pnlTopAccounts, 1)
                analyticsTable.SetRow(pnlTopAccounts, 0)
                analyticsTable.Height = ScaleLogical(WideAnalyticsHeight)
            End If
        Finally
            analyticsTable.ResumeLayout(True)
        End Try
    End Sub

    Private Function ScaleLogical(value As Integer) As Integer
        ' Falls back to 96 DPI, a scale of 1, when no positive DPI is reported.
        Dim dpi As Integer = If(DeviceDpiOf(Me) > 0, DeviceDpiOf(Me), 96)
        ' Scales from the 96-DPI baseline, never below 1. Example: at 120 DPI, 400 becomes 500,
        ' and 0 becomes 1.
        Return Math.Max(1, CInt(value * dpi / 96.0))
    End Function

End Class
