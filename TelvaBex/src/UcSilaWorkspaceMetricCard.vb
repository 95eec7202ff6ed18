' Shows one workspace metric as a clickable card. BindMetric stores the metric, decides visibility
' from IsVisible, Sensitive and the caller's amount permission, and fills the value, unit and
' comparison labels; BindUnavailable shows a dash placeholder instead. Theme colours come from
' VelratoWorkspaceThemeHelper and are reapplied whenever the default DevExpress look-and-feel
' style changes, and that handler is detached on Disposed. A click anywhere on the card raises
' MetricInvoked when the bound metric has a drilldown key, and a double click raises
' MetricDetailRequested when it has a detail command name.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization

<DefaultProperty(NameOf(UcSilaWorkspaceMetricCard.MetricKey))>
Partial Public Class UcSilaWorkspaceMetricCard
    Inherits DevExpress.XtraEditors.XtraUserControl

    Public Event MetricInvoked(metric As VelratoWorkspaceMetric)
    Public Event MetricDetailRequested(metric As VelratoWorkspaceMetric)

    Private _metricKey As String = String.Empty
    ''' <summary>
    ''' The metric last passed to BindMetric, or Nothing after BindUnavailable; the click handlers
    ''' read it, so neither event fires while it is Nothing.
    ''' </summary>
    Private _metric As VelratoWorkspaceMetric
    ''' <summary>
    ''' Read only inside ApplyWorkspaceTheme, so changing it takes effect on the next theme
    ''' application.
    ''' </summary>
    Public Property ProminentCaption As Boolean = False

    Public Sub New()
        InitializeComponent()
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Public Sub ApplyWorkspaceTheme()
        ' The handler hangs off the shared default look-and-feel, so work on a disposed or
        ' disposing control is skipped.
        If IsDisposed OrElse Disposing Then Return

        Dim surfaceBackColor = VelratoWorkspaceThemeHelper.WindowColor
        Dim surfaceTextColor = VelratoWorkspaceThemeHelper.GetTextColor(surfaceBackColor)
        Dim mutedTextColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(surfaceBackColor)

        BackColor = VelratoWorkspaceThemeHelper.ControlColor
        pnlCard.Appearance.BackColor = surfaceBackColor
        pnlCard.Appearance.BorderColor = VelratoWorkspaceThemeHelper.BorderColor
        pnlCard.Appearance.Options.UseBackColor = True
        pnlCard.Appearance.Options.UseBorderColor = True
        lblCaption.Appearance.ForeColor = mutedTextColor
        lblValue.Appearance.ForeColor = surfaceTextColor
        lblUnit.Appearance.ForeColor = mutedTextColor
        lblComparison.Appearance.ForeColor = mutedTextColor

        If Me.ProminentCaption = True Then
            lblCaption.Appearance.ForeColor = surfaceTextColor
            lblCaption.Appearance.Font = New Font("Segoe UI", 10, FontStyle.Bold)
            ' A value already split over two lines gets 16 pt instead of 24 pt; the check reads
            ' lblValue.Text at the moment the theme is applied.
            lblValue.Appearance.Font = New Font("Segoe UI", If(lblValue.Text.Contains(Environment.NewLine), 16, 24), FontStyle.Bold)
        End If
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    <Category("Sila Workspace")>
    Public Property MetricKey As String
        Get
            Return _metricKey
        End Get
        Set(value As String)
            ' Nothing becomes empty and surrounding spaces are dropped, e.g. " sales " is stored
            ' as "sales".
            _metricKey = If(value, String.Empty).Trim()
        End Set
    End Property

    <Category("Sila Workspace")>
    Public Property Caption As String
        Get
            Return lblCaption.Text
        End Get
        Set(value As String)
            lblCaption.Text = If(value, String.Empty)
        End Set
    End Property

    <Category("Sila Workspace")>
    Public Property AccentColor As Color
        Get
            Return pnlAccent.Appearance.BackColor
        End Get
        Set(value As Color)
            pnlAccent.Appearance.BackColor = value
            pnlAccent.Appearance.Options.UseBackColor = True
        End Set
    End Property

    Public Sub BindMetric(metric As VelratoWorkspaceMetric, canViewAmounts As Boolean)
        _metric = metric

        ' Shown only if present, flagged visible, and either not sensitive or the caller may view
        ' amounts; a sensitive metric with canViewAmounts False hides the card.
        Dim shouldShow As Boolean = metric IsNot Nothing AndAlso metric.IsVisible AndAlso (Not metric.Sensitive OrElse canViewAmounts)
        Visible = shouldShow

        ' Hidden cards clear their labels and Tag so no stale figures remain, while _metric still
        ' keeps the argument.
        If shouldShow = False Then
            lblValue.Text = String.Empty
            lblUnit.Text = String.Empty
            lblComparison.Text = String.Empty
            UpdateOptionalRows(False, False)
            Tag = Nothing
            Return
        End If

        Tag = metric
        Caption = metric.Caption
        lblUnit.Text = ResolveUnitText(metric)
        lblComparison.Text = If(metric.HasComparison = False, String.Empty, ResolveComparisonText(metric))
        UpdateOptionalRows(metric.HasComparison, Not String.IsNullOrWhiteSpace(lblUnit.Text))

        ' A preformatted DisplayValue wins over Kind-based formatting, and the early return skips
        ' the Select below.
        If String.IsNullOrWhiteSpace(metric.DisplayValue) = False Then
            lblValue.Text = metric.DisplayValue.Trim()
            Cursor = If(IsInteractive(metric) = False, Cursors.Default, Cursors.Hand)
            Return
        End If

        ' Currency and Ratio get two decimals, Percentage one decimal plus a percent sign (12.345
        ' gives 12.3% in an English culture), any other kind a whole number with group separators.
        Select Case metric.Kind
            Case VelratoWorkspaceMetricKind.Currency, VelratoWorkspaceMetricKind.Ratio
                lblValue.Text = metric.Value.ToString("N2", CultureInfo.CurrentCulture)
            Case VelratoWorkspaceMetricKind.Percentage
                lblValue.Text = metric.Value.ToString("N1", CultureInfo.CurrentCulture) & "%"
            Case Else
                lblValue.Text = metric.Value.ToString("N0", CultureInfo.CurrentCulture)
        End Select

        Cursor = If(IsInteractive(metric) = False, Cursors.Default, Cursors.Hand)
    End Sub

    ''' <summary>
    ''' Only selects the hand cursor; the click handlers check DrilldownKey and DetailCommandName
    ''' separately.
    ''' </summary>
    Private Shared Function IsInteractive(metric As VelratoWorkspaceMetric) As Boolean
        Return metric IsNot Nothing AndAlso
               (Not String.IsNullOrWhiteSpace(metric.DrilldownKey) OrElse
                Not String.IsNullOrWhiteSpace(metric.DetailCommandName))
    End Function

    ''' <summary>
    ''' The caption is kept unless a non-blank captionText is given, and clearing _metric stops both
    ''' click events.
    ''' </summary>
    Public Sub BindUnavailable(Optional captionText As String = Nothing)
        _metric = Nothing
        Tag = Nothing
        Visible = True

        If Not String.IsNullOrWhiteSpace(captionText) Then
            Caption = captionText.Trim()
        End If

        lblValue.Text = "—"
        lblUnit.Text = String.Empty
        lblComparison.Text = String.Empty
        UpdateOptionalRows(False, False)
        Cursor = Cursors.Default
    End Sub

    Private Sub UpdateOptionalRows(showComparison As Boolean, showUnit As Boolean)
        lblComparison.Visible = showComparison
        lblUnit.Visible = showUnit
        ' Re-runs the layout so rows hidden or shown above take effect at once.
        metricLayout.PerformLayout()
    End Sub

    Private Shared Function ResolveComparisonText(metric As VelratoWorkspaceMetric) As String
        If metric Is Nothing OrElse metric.HasComparison = False Then Return String.Empty

        If Not String.IsNullOrWhiteSpace(metric.ComparisonDisplayValue) Then
            Return metric.ComparisonDisplayValue.Trim()
        End If

        ' Count metrics show the previous value as a whole number, all other kinds with two
        ' decimals.
        Dim previousText = If(metric.Kind = VelratoWorkspaceMetricKind.Count,
                              metric.PreviousValue.ToString("N0", CultureInfo.CurrentCulture),
                              metric.PreviousValue.ToString("N2", CultureInfo.CurrentCulture))

        ' With a zero previous value no percentage is computed: 0 to 0 shows 0%, anything else a
        ' fixed word. Otherwise a positive ChangePercent gets an explicit plus, e.g. 5.24 gives
        ' +5.2% in an English culture, while negatives keep their own minus.
        Dim changeText = If(metric.PreviousValue = 0D,
                            If(metric.Value = 0D, "0%", "جديد"),
                            If(metric.ChangePercent > 0D, "+", String.Empty) &
                            metric.ChangePercent.ToString("N1", CultureInfo.CurrentCulture) & "%")

        ' Joins a fixed prefix, the previous value and the change with a vertical bar.
        Return "السابق " & previousText & " | " & changeText
    End Function

    Private Shared Function ResolveUnitText(metric As VelratoWorkspaceMetric) As String
        If metric Is Nothing OrElse String.IsNullOrWhiteSpace(metric.Unit) Then Return String.Empty

        ' Unit codes match case-insensitively after trimming; count and percentage codes yield no
        ' unit label.
        Select Case metric.Unit.Trim().ToUpperInvariant()
            Case "COUNT", "PERCENT", "PERCENTAGE"
                Return String.Empty
            Case "SYSTEMCURRENCY"
                ' Any exception while reading SysCurrName leaves the unit blank instead of
                ' breaking the binding.
                Try
                    Return If(SysCurrName, String.Empty).ToString().Trim()
                Catch
                    Return String.Empty
                End Try
            Case Else
                Return metric.Unit.Trim()
        End Select
    End Function

    ''' <summary>
    ''' One handler covers the control and every child panel and label, so a click anywhere on the
    ''' card behaves alike.
    ''' </summary>
    Private Sub MetricCard_Click(sender As Object, e As EventArgs) Handles Me.Click, pnlCard.Click, lblValue.Click, lblComparison.Click, lblUnit.Click, lblCaption.Click, pnlAccent.Click
        If _metric IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_metric.DrilldownKey) Then
            RaiseEvent MetricInvoked(_metric)
        End If
    End Sub

    Private Sub MetricCard_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick, pnlCard.DoubleClick, lblValue.DoubleClick, lblComparison.DoubleClick, lblUnit.DoubleClick, lblCaption.DoubleClick, pnlAccent.DoubleClick
        If _metric IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_metric.DetailCommandName) Then
            RaiseEvent MetricDetailRequested(_metric)
        End If
    End Sub

    Private Sub UcSilaWorkspaceMetricCard_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches from the shared default look-and-feel, which would otherwise keep referencing
        ' this disposed card.
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub
End Class
