<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptMarbleInvoice
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents CommerceDetail As DevExpress.XtraReports.UI.SubBand
    Friend WithEvents OperationDetail As DevExpress.XtraReports.UI.SubBand
    Friend WithEvents WorkerPayDetail As DevExpress.XtraReports.UI.SubBand
    Friend WithEvents CommerceSummary As DevExpress.XtraReports.UI.SubBand
    Friend WithEvents WorkerSummary As DevExpress.XtraReports.UI.SubBand
    Friend WithEvents DocumentFooter As DevExpress.XtraReports.UI.SubBand
    Friend WithEvents XrControlStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle2 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle3 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel15 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel17 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelTitel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrHesabInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelDate As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelCurrency As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents CommerceHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents CommerceHeaderRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents CommerceHeaderNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceHeaderDescription As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceHeaderDimensions As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceHeaderEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceHeaderQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PriceCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GrossCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents OperationHeaderRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents OperationHeaderNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationHeaderDescription As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationHeaderDimensions As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationHeaderEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationHeaderQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PieceRule As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents OperationHeaderWorker As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationWorkerCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents EdgeLegend As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents WorkerHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents WorkerHeaderRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents WorkerHeaderNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerHeaderDescription As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerHeaderDimensions As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerHeaderEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerHeaderQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerRateCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerQuantityCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerAmountCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents CommerceTableRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents CommerceNoCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceDescriptionCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceDimensionsCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceEdgesCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CommerceQuantityCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PriceCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GrossCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents OperationTableRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents OperationNoCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationDescriptionCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationDimensionsCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationEdgesCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents OperationQuantityCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerPayTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents WorkerPayTableRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents WorkerNoCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerDescriptionCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerDimensionsCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerEdgesCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerQuantityUnitCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerRateCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerQuantityCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WorkerAmountCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrTable3 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrLabel21 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel20 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel14 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelAlkhasm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelAlsafy As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GrossTotalLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DiscountTotalLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents NetTotalLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents WorkerSummaryCaption As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents WorkerTotalLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SaleSummaryCaption As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SaleTotalLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrNote As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents XrLabelUserSing As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabel22 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel37 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents FatoraTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ReportTitle As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents InvoiceNumber As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents InvoiceDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents CustomerName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents CurrencyName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents InvoiceNote As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Note As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents CharTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents QrText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents GrossTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents DiscountTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents NetTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents WorkerTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SaleTotal As DevExpress.XtraReports.Parameters.Parameter
End Class
