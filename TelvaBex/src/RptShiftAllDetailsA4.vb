Option Strict On
Option Explicit On

Partial Public Class RptShiftAllDetailsA4
    Inherits DevExpress.XtraReports.UI.XtraReport
    Implements IShiftAllDetailsReport

    ''' <summary>
    ''' Builds the designer-defined layout, so the report instance already has its controls by the
    ''' time PrepareReport hands it to the helper.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Meets the interface by passing this report itself, along with every argument unchanged, to
    ''' the shared helper, which does all the preparation.
    ''' </summary>
    Public Sub PrepareReport(titleText As String, headerText As String, footerText As String, selectedParts As IEnumerable(Of String), paperName As String) Implements IShiftAllDetailsReport.PrepareReport
        RptShiftAllDetailsReportHelper.Prepare(Me, titleText, headerText, footerText, selectedParts, paperName)
    End Sub
End Class
