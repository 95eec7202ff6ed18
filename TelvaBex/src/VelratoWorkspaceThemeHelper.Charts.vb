Option Strict On
Option Explicit On

Imports System.Drawing
Imports DevExpress.XtraCharts

Partial Public NotInheritable Class VelratoWorkspaceThemeHelper
    ''' <summary>Gives a chart and its legend the workspace window colour and matching text.</summary>
    Public Shared Sub ApplyChart(chart As ChartControl)
        If chart Is Nothing OrElse chart.IsDisposed Then Return
        chart.BackColor = WindowColor
        chart.ForeColor = GetTextColor(WindowColor)
        chart.Legend.BackColor = WindowColor
        chart.Legend.TextColor = GetTextColor(WindowColor)
    End Sub
End Class
