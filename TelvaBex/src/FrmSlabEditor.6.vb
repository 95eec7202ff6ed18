' Produces the live Item Statement report for the editor's current item. The statement data is
' loaded on a worker thread and the stored layout is read. A new report is then laid out, bound,
' given the footer and rendered before it is returned.
Imports System.Data.SqlClient
Imports System.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class FrmSlabEditor
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Live Item Statement Report"

    ''' <summary>
    ''' Builds the Item Statement report for the current item.
    ''' The caller owns the returned report.
    ''' </summary>
    Friend Async Function BuildItemStatementReportAsync() As Task(Of RptSlabItemStatement)
        ' The field is copied to a local so the background lambda reads the item id as it was when
        ' the call began.
        Dim itemId As Long = _itemId
        Dim statement As VelratoSlabItemStatement = Await Task.Run(Function() SilaSlabBarcodeService.LoadItemStatement(itemId))
        Dim layout As Byte() = Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyAsync(RptSlabItemStatement.LayoutKey, 0L)

        Dim rpt As New RptSlabItemStatement()
        ' If layout, binding or rendering throws, the half-built report is disposed before the
        ' exception is rethrown, so the caller only takes ownership of a fully rendered report.
        Try
            FrmReportsDesigner.ApplyLayoutFromXmlBytes(rpt, layout)
            rpt.Name = RptSlabItemStatement.LayoutKey
            rpt.Bind(statement, _companyTitle, _companyAddress, Convert.ToString(UserCaption, Globalization.CultureInfo.CurrentCulture))
            VelratoReportBranding.ApplyFooter(rpt)
            rpt.CreateDocument()
            Return rpt
        Catch
            rpt.Dispose()
            Throw
        End Try
    End Function

#End Region

End Class
