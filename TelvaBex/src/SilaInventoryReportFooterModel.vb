' Models report footer lines. Each line has a caption and an ordered list of metrics, and each
' metric renders as its caption followed by its value formatted through
' VelratoInventoryReportFooterModel.FormatDecimal.
Option Strict On
Imports System.Collections.Generic
Public NotInheritable Class SilaInventoryReportFooterMetric
    Public Property Caption As String
    Public Property Value As Decimal
    ''' <summary>
    ''' This default applies only to metrics created directly, because AddMetric always overwrites
    ''' it with its argument.
    ''' </summary>
    Public Property Format As String = "0.000"
    Public Property NumberKind As VelratoNumberKind?
    Public ReadOnly Property DisplayText As String
        Get
            Return Caption & ": " & VelratoInventoryReportFooterModel.FormatDecimal(Value, Format)
        End Get
    End Property
End Class

Public NotInheritable Class SilaInventoryReportFooterLine
    Public Property Caption As String
    ''' <summary>
    ''' The list is created once per line and cannot be replaced, so callers add to it in place.
    ''' </summary>
    Public ReadOnly Property Metrics As List(Of SilaInventoryReportFooterMetric) = New List(Of SilaInventoryReportFooterMetric)()
    Public Function AddMetric(ByVal caption As String, ByVal value As Decimal, ByVal format As String) As SilaInventoryReportFooterMetric
        Dim metric As New SilaInventoryReportFooterMetric() With {.Caption = caption, .Value = value, .Format = format}
        Metrics.Add(metric)
        Return metric
    End Function
End Class
