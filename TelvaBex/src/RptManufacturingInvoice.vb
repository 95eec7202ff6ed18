' Produces a price-free version of the report: it hides the price and total cells in the XrPH,
' XrP, XrRH and XrR sets and clears the ProductsCaptionNote parameter. It then hides the expense
' band, both section footers, XrSummary and XrCharTotal, moves the signature block and bottom note
' up into the freed space, and shrinks ReportFooter to fit.
Partial Public Class RptManufacturingInvoice
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Sub HidePrices()
        For Each c As DevExpress.XtraReports.UI.XRTableCell In {XrPH_Materials, XrPH_Expenses, XrPH_UnitCost, XrPH_Total, _
                                      XrP_Materials, XrP_Expenses, XrP_UnitCost, XrP_Total, _
                                      XrRH_Price, XrRH_Total, XrR_Price, XrR_Total}
            c.Visible = False
        Next

        Parameters("ProductsCaptionNote").Value = ""
        ReportFooterProducts.Visible = False
        DetailReportExpenses.Visible = False
        ReportFooterRaw.Visible = False
        XrSummary.Visible = False
        XrCharTotal.Visible = False
        XrSignCaptions.TopF = XrSummary.TopF
        XrSignLines.TopF = XrSignCaptions.BottomF
        XrBottomNote.TopF = XrSignLines.BottomF + 8
        ReportFooter.HeightF = XrBottomNote.BottomF + 6
    End Sub
End Class
