' Sets up a DevExpress XY chart from a chart binding definition and picks which series to show for
' the requested chart kind. Apply sets the axis ranges, titles, label patterns and overlap
' handling. SelectSeries shows either bar or non-bar series and returns one of them. Both do
' nothing without a chart, and both treat a missing binding as a default-constructed one. Empty or
' whitespace-only binding text falls back to fixed captions and patterns.
Imports DevExpress.XtraCharts

Public NotInheritable Class VelratoWorkspaceChartPresentation

    ''' <summary>
    ''' The class has only shared members, so no instances are made.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Sub Apply(chart As ChartControl, binding As VelratoWorkspaceChartBindingDefinition)
        If chart Is Nothing Then Exit Sub
        If binding Is Nothing Then binding = New VelratoWorkspaceChartBindingDefinition()

        Dim diagram = TryCast(chart.Diagram, XYDiagram)
        ' A diagram that is not an XYDiagram has no axes to set, so Apply exits here before
        ' touching the series scale types.
        If diagram Is Nothing Then Exit Sub

        For Each series As Series In chart.Series
            series.ArgumentScaleType = ScaleType.Qualitative
            series.ValueScaleType = ScaleType.Numerical
        Next

        ' Automatic ranges make both axes follow the bound data rather than a fixed span.
        diagram.AxisX.VisualRange.Auto = True
        diagram.AxisX.WholeRange.Auto = True
        diagram.AxisY.VisualRange.Auto = True
        diagram.AxisY.WholeRange.Auto = True

        diagram.AxisX.Title.Text = NormalizeCaption(binding.ArgumentCaption, "التصنيف")
        diagram.AxisX.Title.Visibility = DevExpress.Utils.DefaultBoolean.True
        diagram.AxisY.Title.Text = NormalizeCaption(binding.ValueCaption, "القيمة")
        diagram.AxisY.Title.Visibility = DevExpress.Utils.DefaultBoolean.True

        diagram.AxisX.Label.Visible = True
        diagram.AxisY.Label.Visible = True
        ' The fallback "{A}" prints the argument unchanged, and "{V:N2}" prints values with two
        ' decimals, for example 1234.5 as 1,234.50 under a culture that uses comma grouping.
        diagram.AxisX.Label.TextPattern = NormalizePattern(binding.ArgumentFormatString, "{A}")
        diagram.AxisY.Label.TextPattern = NormalizePattern(binding.ValueFormatString, "{V:N2}")

        diagram.AxisX.Label.ResolveOverlappingOptions.AllowRotate = True
        diagram.AxisX.Label.ResolveOverlappingOptions.AllowStagger = True
        diagram.AxisX.Label.ResolveOverlappingOptions.AllowHide = True
        diagram.AxisX.Label.ResolveOverlappingOptions.MinIndent = 4
        ' Crowded argument labels may rotate, stagger or hide, but value labels are never hidden.
        diagram.AxisY.Label.ResolveOverlappingOptions.AllowHide = False
    End Sub

    Public Shared Function SelectSeries(chart As ChartControl, binding As VelratoWorkspaceChartBindingDefinition) As Series
        If chart Is Nothing OrElse chart.Series.Count = 0 Then Return Nothing
        If binding Is Nothing Then binding = New VelratoWorkspaceChartBindingDefinition()

        ' For the bar kind, only SideBySideBarSeriesView series stay visible. For any other kind,
        ' only non-bar series stay visible.
        Dim showBar As Boolean = binding.ChartKind = VelratoWorkspaceModuleChartKind.Bar
        Dim selectedSeries As Series = Nothing

        For Each series As Series In chart.Series
            Dim isBarSeries = TypeOf series.View Is SideBySideBarSeriesView
            series.Visible = If(showBar, isBarSeries, Not isBarSeries)
            ' The first visible series in collection order becomes the result.
            If series.Visible AndAlso selectedSeries Is Nothing Then
                selectedSeries = series
            End If
        Next

        ' When no series fits the kind, the first series is forced visible so the chart is not
        ' blank. The others stay hidden.
        If selectedSeries Is Nothing Then
            selectedSeries = chart.Series(0)
            selectedSeries.Visible = True
        End If

        Return selectedSeries
    End Function

    Private Shared Function NormalizeCaption(value As String, fallback As String) As String
        ' Null and whitespace-only values both give the fallback. For example, "  " returns the
        ' fallback and " Total " returns "Total".
        Dim result = If(value, String.Empty).Trim()
        Return If(result.Length = 0, fallback, result)
    End Function

    Private Shared Function NormalizePattern(value As String, fallback As String) As String
        Dim result = If(value, String.Empty).Trim()
        Return If(result.Length = 0, fallback, result)
    End Function

End Class
