' Builds and drives a trial-balance report form: the constructor groups the on-screen labels and
' rank grids into ordered lists, hooks the filter editors, grid events and the global skin event,
' and assigns default dates and mode. Colors are applied in two layers: ApplySilaTheme repaints
' the chart from the theme helper and then, when a current snapshot exists, ApplyResultColors
' colors the three difference labels and the quality label from the computed output. The grid's
' group captions and row colors are computed at draw time from the same snapshot. The header row's
' height is recalculated whenever the header or root layout changes size.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json

Partial Public Class FrmMezanAlmoraja
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property SelectedTreeID As Long

    ''' <summary>
    ''' Lists hold opening, movement and closing in that order, so a given index refers to the same
    ''' period column in each list.
    ''' </summary>
    Private _values As New List(Of LabelControl)
    ''' <summary>
    ''' Index 0, 1 and 2 line up with the pairs ma1/da1, ma/da and ma2/da2 in ApplyResultColors.
    ''' </summary>
    Private _differences As New List(Of LabelControl)
    Private _ranks As New List(Of DevExpress.XtraGrid.GridControl)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The null check inside makes repeat calls harmless, and ProcessCmdKey relies on that by
        ' calling it again.
        EnsureReportShell()
        AddHandler HeaderLayout.SizeChanged, AddressOf HeaderViewportChanged
        _values.AddRange(New LabelControl() {ValueOpening, ValueMovement, ValueClosing})
        _differences.AddRange(New LabelControl() {DifferenceOpening, DifferenceMovement, DifferenceClosing})
        _scopeLabel = ScopeLabel
        _accountsLabel = ValueAccounts
        _qualityLabel = QualityLabel
        ' _chart must be assigned before ApplySilaTheme runs below, because that method
        ' dereferences it at once.
        _chart = ChartTrialBalance
        _ranks.AddRange(New DevExpress.XtraGrid.GridControl() {RankDebitGrid, RankCreditGrid, RankMovementGrid})
        WireGridEvents()
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf SilaSkinChanged
        ApplySilaTheme()
        AddHandler TreeID.EditValueChanged, AddressOf AccountingFilterChanged
        AddHandler TreeCostID.EditValueChanged, AddressOf AccountingFilterChanged
        AddHandler TreeParentLevel.EditValueChanged, AddressOf AccountingFilterChanged
        AddHandler ProjectID.EditValueChanged, AddressOf AccountingFilterChanged
        AddHandler BranchID.EditValueChanged, AddressOf AccountingFilterChanged
        ' _binding is raised while the defaults are assigned and lowered afterwards, the same
        ' pattern BtnClear_Click uses around its reset.
        _binding = True
        ' The range runs from the first of the current month to today, e.g. on the 20th it covers
        ' days 1 through 20.
        FromDate.EditValue = New Date(Date.Today.Year, Date.Today.Month, 1)
        ToDate.EditValue = Date.Today
        MezanType.EditValue = 2
        _binding = False
        UpdateActionState()
        ' Passing the components container ties the timer's disposal to the form; it ticks every
        ' 1000 ms but is not started here.
        _sessionTimer = New Timer(components) With {.Interval = 1000}
        AddHandler _sessionTimer.Tick, Sub() EnsureCurrentSession()
    End Sub

    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            ' Each listed editor is paired with a function that returns an empty string.
            Dim modeText As New Dictionary(Of DevExpress.XtraEditors.BaseEdit, Func(Of String)) From {{MezanType, Function() ""}, {ChFullLoadedScope, Function() ""}}
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, FooterCommands, Nothing, Nothing, Nothing, modeText)
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        ' The shell sees each key first; returning True stops the base form from processing it as
        ' well.
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub WireGridEvents()
        AddHandler GridView1.ColumnFilterChanged, AddressOf LeafFilterChanged
        AddHandler GridView1.CustomDrawGroupRow, Sub(sender, e)
                                                     If _snapshot IsNot Nothing Then
                                                         ' The group value is converted to Int64 and matched
                                                         ' against the TreeID column of the output's Groups
                                                         ' table, and the output is rebuilt on every group
                                                         ' row draw.
                                                         Dim GroupKey As Long = Convert.ToInt64(GridView1.GetGroupRowValue(e.RowHandle))
                                                         ' Invariant culture keeps the number in the filter
                                                         ' expression free of local digit formatting.
                                                         Dim Selected = _snapshot.CreateOutput(CurrentMode(), Nothing, "", False).Groups.Select("TreeID=" & GroupKey.ToString(CultureInfo.InvariantCulture))
                                                         If Selected.Length > 0 Then
                                                             ' The caption becomes "TreeNum - TreeName"; when no
                                                             ' group row matches, the grid's default group text
                                                             ' is left as is.
                                                             DirectCast(e.Info, DevExpress.XtraGrid.Views.Grid.ViewInfo.GridGroupRowInfo).GroupText = CStr(Selected(0)("TreeNum")) & " - " & CStr(Selected(0)("TreeName"))
                                                         End If
                                                     End If
                                                 End Sub
        AddHandler GridView1.RowCellStyle, Sub(sender, e)
                                               Dim Row = GridView1.GetDataRow(e.RowHandle)
                                               If Row IsNot Nothing AndAlso SilaTrialBalancePresentation.IsMissingAccount(Row) Then e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.WarningColor
                                           End Sub
    End Sub

    Private Sub SilaSkinChanged(sender As Object, e As EventArgs)
        ' StyleChanged is raised by the shared default look and feel, so this check stops a
        ' disposed form from repainting its controls.
        If IsDisposed OrElse Disposing Then Return
        ApplySilaTheme()
    End Sub

    Private Sub ApplySilaTheme()
        _chart.BackColor = VelratoWorkspaceThemeHelper.WindowColor
        _chart.BorderOptions.Color = VelratoWorkspaceThemeHelper.BorderColor
        _chart.Legend.BackColor = VelratoWorkspaceThemeHelper.WindowColor
        _chart.Legend.TextColor = VelratoWorkspaceThemeHelper.ControlTextColor
        VelratoWorkspaceThemeHelper.ApplySeriesColor(DebitSeries, VelratoWorkspaceThemeHelper.PrimaryColor)
        VelratoWorkspaceThemeHelper.ApplySeriesColor(CreditSeries, VelratoWorkspaceThemeHelper.DangerColor)
        Dim Diagram = TryCast(_chart.Diagram, DevExpress.XtraCharts.XYDiagram)
        If Diagram IsNot Nothing Then
            Diagram.DefaultPane.BackColor = VelratoWorkspaceThemeHelper.WindowColor
            Diagram.DefaultPane.BorderColor = VelratoWorkspaceThemeHelper.BorderColor
            Diagram.AxisX.Color = VelratoWorkspaceThemeHelper.BorderColor
            Diagram.AxisY.Color = VelratoWorkspaceThemeHelper.BorderColor
            Diagram.AxisX.Label.TextColor = VelratoWorkspaceThemeHelper.ControlTextColor
            Diagram.AxisY.Label.TextColor = VelratoWorkspaceThemeHelper.ControlTextColor
        End If
        ' Result colors are reapplied only when a snapshot exists and is not stale.
        If _snapshot IsNot Nothing AndAlso Not _stale Then
            Dim Output = CaptureTrialBalanceOutput(False)
            If Output IsNot Nothing Then ApplyResultColors(Output)
        End If
        GridControl1.Invalidate()
    End Sub

    Private Sub ApplyResultColors(output As SilaTrialBalanceOutput)
        Dim Calculated() As String = {"ma1", "ma", "ma2"}
        Dim Recorded() As String = {"da1", "da", "da2"}
        Dim Totals As Dictionary(Of String, Decimal) = output.Totals
        For Index As Integer = 0 To 2
            ' Calculated minus recorded, e.g. ma1 = 1500 and da1 = 1500 gives 0 and the success
            ' color, while 1500 against 1450 gives 50 and the danger color.
            Dim Difference As Decimal = Totals(Calculated(Index)) - Totals(Recorded(Index))
            ' Partial output always gets the plain text color, whatever the difference is.
            _differences(Index).Appearance.ForeColor = If(output.IsPartial, VelratoWorkspaceThemeHelper.ControlTextColor, If(Difference = 0D, VelratoWorkspaceThemeHelper.SuccessColor, VelratoWorkspaceThemeHelper.DangerColor))
        Next
        ' Any missing account, even one, switches the quality label to the warning color.
        _qualityLabel.Appearance.ForeColor = If(output.MissingAccountCount > 0, VelratoWorkspaceThemeHelper.WarningColor, VelratoWorkspaceThemeHelper.SuccessColor)
    End Sub

    Private Sub BtnClear_Click(sender As Object, e As EventArgs) Handles BtnClear.Click
        ' Clearing is ignored while the form is busy or its results are stale.
        If _busy OrElse _stale Then Return
        _binding = True
        Try
            SearchText.Text = ""
            _leafFilter = ""
            _leafFilterDescription = ""
            GridView1.ActiveFilter.Clear()
        Finally
            _binding = False
        End Try
        ' ApplyMode runs only after _binding is lowered again.
        ApplyMode()
    End Sub

    Private Sub PreviewButton_Click(sender As Object, e As EventArgs) Handles BtnZoomIn.Click, BtnZoomOut.Click, BtnFind.Click, BtnFirst.Click, BtnPrevious.Click, BtnNext.Click, BtnLast.Click
        ' The button's ToolTip text serves as the command name, so editing a tooltip changes the
        ' command that is sent.
        PreviewCommand(DirectCast(sender, SimpleButton).ToolTip)
    End Sub

    ''' <summary>
    ''' Runs both from this Handles clause on RootLayout and from the handler the constructor adds
    ''' for HeaderLayout.
    ''' </summary>
    Private Sub HeaderViewportChanged(sender As Object, e As EventArgs) Handles RootLayout.SizeChanged
        ' Returns early when the header layout is absent or the root layout has fewer than two
        ' rows.
        If HeaderLayout Is Nothing OrElse RootLayout.RowStyles.Count < 2 Then Return
        ' The header row is capped at 46% of the root height, e.g. a 600 px root and a 350 px
        ' header give min(350, 276) = 276.
        RootLayout.RowStyles(0).Height = Math.Min(CSng(HeaderLayout.Height), CSng(RootLayout.ClientSize.Height * 0.46))
    End Sub

End Class
