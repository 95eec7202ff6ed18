Partial Class RptMarbleInvoice
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the report designer
    'It can be modified using the report designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary2 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary3 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim QRCodeGS1Generator1 As DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator = New DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.CommerceDetail = New DevExpress.XtraReports.UI.SubBand()
        Me.OperationDetail = New DevExpress.XtraReports.UI.SubBand()
        Me.WorkerPayDetail = New DevExpress.XtraReports.UI.SubBand()
        Me.CommerceSummary = New DevExpress.XtraReports.UI.SubBand()
        Me.WorkerSummary = New DevExpress.XtraReports.UI.SubBand()
        Me.DocumentFooter = New DevExpress.XtraReports.UI.SubBand()
        Me.XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle2 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle3 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelTitel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrHesabInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelDate = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelCurrency = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.CommerceHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.CommerceHeaderRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CommerceHeaderNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceHeaderDescription = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceHeaderDimensions = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceHeaderEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceHeaderQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PriceCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GrossCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.OperationHeaderRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.OperationHeaderNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationHeaderDescription = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationHeaderDimensions = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationHeaderEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationHeaderQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationHeaderWorker = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PieceRule = New DevExpress.XtraReports.UI.FormattingRule()
        Me.WorkerHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.WorkerHeaderRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.WorkerHeaderNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerHeaderDescription = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerHeaderDimensions = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerHeaderEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerHeaderQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerRateCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerQuantityCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerAmountCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceTable = New DevExpress.XtraReports.UI.XRTable()
        Me.CommerceTableRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CommerceNoCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceDescriptionCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceDimensionsCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceEdgesCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CommerceQuantityCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PriceCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GrossCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationTable = New DevExpress.XtraReports.UI.XRTable()
        Me.OperationTableRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.OperationNoCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationDescriptionCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationDimensionsCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationEdgesCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationQuantityCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.OperationWorkerCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerPayTable = New DevExpress.XtraReports.UI.XRTable()
        Me.WorkerPayTableRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.WorkerNoCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerDescriptionCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerDimensionsCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerEdgesCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerQuantityUnitCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerRateCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerQuantityCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WorkerAmountCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrTable3 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrLabel21 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelAlkhasm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelAlsafy = New DevExpress.XtraReports.UI.XRLabel()
        Me.GrossTotalLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.DiscountTotalLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.NetTotalLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.WorkerSummaryCaption = New DevExpress.XtraReports.UI.XRLabel()
        Me.WorkerTotalLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.SaleSummaryCaption = New DevExpress.XtraReports.UI.XRLabel()
        Me.SaleTotalLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrNote = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        Me.XrLabelUserSing = New DevExpress.XtraReports.UI.XRLabel()
        Me.EdgeLegend = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportTitle = New DevExpress.XtraReports.Parameters.Parameter()
        Me.InvoiceNumber = New DevExpress.XtraReports.Parameters.Parameter()
        Me.InvoiceDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.CustomerName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.CurrencyName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.InvoiceNote = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Note = New DevExpress.XtraReports.Parameters.Parameter()
        Me.CharTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.QrText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.GrossTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.DiscountTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.NetTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.WorkerTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SaleTotal = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.CommerceHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OperationHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommerceTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OperationTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkerPayTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Name = "BottomMargin"
        '
        'ReportHeader
        '
        Me.ReportHeader.Name = "ReportHeader"
        '
        'PageHeader
        '
        Me.PageHeader.Name = "PageHeader"
        '
        'Detail
        '
        Me.Detail.Name = "Detail"
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageFooter
        '
        Me.PageFooter.Name = "PageFooter"
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 20.0!
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 20.0!
        '
        'ReportHeader
        '
        Me.ReportHeader.HeightF = 227.0001!
        '
        'PageHeader
        '
        Me.PageHeader.HeightF = 41.99999!
        '
        'ReportFooter
        '
        Me.ReportFooter.HeightF = 8.0!
        '
        'PageFooter
        '
        Me.PageFooter.HeightF = 37.91014!
        '
        'Detail
        '
        Me.Detail.HeightF = 0!
        Me.Detail.StylePriority.UseTextAlignment = False
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CommerceDetail
        '
        Me.CommerceDetail.Name = "CommerceDetail"
        Me.CommerceDetail.HeightF = 20.0!
        '
        'OperationDetail
        '
        Me.OperationDetail.Name = "OperationDetail"
        Me.OperationDetail.HeightF = 20.0!
        Me.OperationDetail.Visible = False
        '
        'WorkerPayDetail
        '
        Me.WorkerPayDetail.Name = "WorkerPayDetail"
        Me.WorkerPayDetail.HeightF = 20.0!
        Me.WorkerPayDetail.Visible = False
        '
        'Detail
        '
        Me.Detail.SubBands.AddRange(New DevExpress.XtraReports.UI.SubBand() {Me.CommerceDetail, Me.OperationDetail, Me.WorkerPayDetail})
        '
        'CommerceSummary
        '
        Me.CommerceSummary.Name = "CommerceSummary"
        Me.CommerceSummary.HeightF = 85.0!
        '
        'WorkerSummary
        '
        Me.WorkerSummary.Name = "WorkerSummary"
        Me.WorkerSummary.HeightF = 30.0!
        Me.WorkerSummary.Visible = False
        '
        'DocumentFooter
        '
        Me.DocumentFooter.Name = "DocumentFooter"
        Me.DocumentFooter.HeightF = 190.0!
        '
        'ReportFooter
        '
        Me.ReportFooter.SubBands.AddRange(New DevExpress.XtraReports.UI.SubBand() {Me.CommerceSummary, Me.WorkerSummary, Me.DocumentFooter})
        '
        'XrControlStyle1
        '
        Me.XrControlStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrControlStyle1.Name = "XrControlStyle1"
        Me.XrControlStyle1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'XrControlStyle2
        '
        Me.XrControlStyle2.Name = "XrControlStyle2"
        Me.XrControlStyle2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'XrControlStyle3
        '
        Me.XrControlStyle3.Name = "XrControlStyle3"
        Me.XrControlStyle3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'Logo
        '
        Me.Logo.Name = "Logo"
        Me.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(4.374496!, 10.00002!)
        Me.Logo.SizeF = New System.Drawing.SizeF(780.0372!, 97.4584!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel4
        '
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(4.207331!, 10.00002!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(761.933!, 37.58334!)
        Me.XrLabel4.StylePriority.UseFont = False
        Me.XrLabel4.StylePriority.UseTextAlignment = False
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel15
        '
        Me.XrLabel15.Name = "XrLabel15"
        Me.XrLabel15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2")})
        Me.XrLabel15.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(30.55156!, 10.00002!)
        Me.XrLabel15.Multiline = True
        Me.XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel15.SizeF = New System.Drawing.SizeF(756.2814!, 37.58334!)
        Me.XrLabel15.StylePriority.UseFont = False
        Me.XrLabel15.StylePriority.UseTextAlignment = False
        Me.XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel1
        '
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(4.291134!, 52.58334!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(761.9328!, 23.74998!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel16
        '
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2")})
        Me.XrLabel16.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(30.63518!, 52.58334!)
        Me.XrLabel16.Multiline = True
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(756.2814!, 23.74998!)
        Me.XrLabel16.StylePriority.UseFont = False
        Me.XrLabel16.StylePriority.UseTextAlignment = False
        Me.XrLabel16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel10
        '
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress")})
        Me.XrLabel10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(4.374493!, 80.33333!)
        Me.XrLabel10.Multiline = True
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(761.933!, 27.12505!)
        Me.XrLabel10.StylePriority.UseFont = False
        Me.XrLabel10.StylePriority.UseTextAlignment = False
        Me.XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel17
        '
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2")})
        Me.XrLabel17.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(30.71874!, 80.33333!)
        Me.XrLabel17.Multiline = True
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(756.2813!, 27.12505!)
        Me.XrLabel17.StylePriority.UseFont = False
        Me.XrLabel17.StylePriority.UseTextAlignment = False
        Me.XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelTitel
        '
        Me.XrLabelTitel.Name = "XrLabelTitel"
        Me.XrLabelTitel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitle + ' رقــم: ' + ?InvoiceNumber")})
        Me.XrLabelTitel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelTitel.LocationFloat = New DevExpress.Utils.PointFloat(4.290939!, 126.7918!)
        Me.XrLabelTitel.Multiline = True
        Me.XrLabelTitel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelTitel.SizeF = New System.Drawing.SizeF(529.6176!, 50.00002!)
        Me.XrLabelTitel.StylePriority.UseBackColor = False
        Me.XrLabelTitel.StylePriority.UseFont = False
        Me.XrLabelTitel.StylePriority.UseTextAlignment = False
        Me.XrLabelTitel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrHesabInfo
        '
        Me.XrHesabInfo.Name = "XrHesabInfo"
        Me.XrHesabInfo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'اسـم الحســـاب : ' + ?CustomerName")})
        Me.XrHesabInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrHesabInfo.LocationFloat = New DevExpress.Utils.PointFloat(2.541676!, 189.2918!)
        Me.XrHesabInfo.Multiline = True
        Me.XrHesabInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrHesabInfo.SizeF = New System.Drawing.SizeF(484.6583!, 31.25005!)
        Me.XrHesabInfo.StylePriority.UseFont = False
        Me.XrHesabInfo.StylePriority.UseTextAlignment = False
        Me.XrHesabInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabelDate
        '
        Me.XrLabelDate.Name = "XrLabelDate"
        Me.XrLabelDate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?InvoiceDate")})
        Me.XrLabelDate.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelDate.LocationFloat = New DevExpress.Utils.PointFloat(487.2!, 189.2918!)
        Me.XrLabelDate.Multiline = True
        Me.XrLabelDate.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelDate.SizeF = New System.Drawing.SizeF(180.0!, 31.25005!)
        Me.XrLabelDate.StylePriority.UseFont = False
        Me.XrLabelDate.StylePriority.UseTextAlignment = False
        Me.XrLabelDate.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabelCurrency
        '
        Me.XrLabelCurrency.Name = "XrLabelCurrency"
        Me.XrLabelCurrency.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'العملة: ' + ?CurrencyName")})
        Me.XrLabelCurrency.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelCurrency.LocationFloat = New DevExpress.Utils.PointFloat(669.2!, 189.2918!)
        Me.XrLabelCurrency.Multiline = True
        Me.XrLabelCurrency.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelCurrency.SizeF = New System.Drawing.SizeF(118.0!, 31.25005!)
        Me.XrLabelCurrency.StylePriority.UseFont = False
        Me.XrLabelCurrency.StylePriority.UseTextAlignment = False
        Me.XrLabelCurrency.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.Logo, Me.XrLabel4, Me.XrLabel15, Me.XrLabel1, Me.XrLabel16, Me.XrLabel10, Me.XrLabel17, Me.XrLabelTitel, Me.XrHesabInfo, Me.XrLabelDate, Me.XrLabelCurrency})
        '
        'XrLine2
        '
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(9.916603!, 29.99999!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(767.4118!, 8.000002!)
        '
        'CommerceHeader
        '
        Me.CommerceHeader.Name = "CommerceHeader"
        Me.CommerceHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CommerceHeader.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.CommerceHeader.SizeF = New System.Drawing.SizeF(787.0!, 30.0!)
        Me.CommerceHeader.StylePriority.UseFont = False
        Me.CommerceHeader.StylePriority.UseTextAlignment = False
        Me.CommerceHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CommerceHeader
        '
        Me.CommerceHeader.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.CommerceHeaderRow})
        '
        'CommerceHeaderRow
        '
        Me.CommerceHeaderRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CommerceHeaderRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CommerceHeaderNo, Me.CommerceHeaderDescription, Me.CommerceHeaderDimensions, Me.CommerceHeaderEdges, Me.CommerceHeaderQuantity, Me.PriceCaption, Me.GrossCaption})
        Me.CommerceHeaderRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.CommerceHeaderRow.Name = "CommerceHeaderRow"
        Me.CommerceHeaderRow.StylePriority.UseBackColor = False
        Me.CommerceHeaderRow.StylePriority.UseFont = False
        Me.CommerceHeaderRow.Weight = 18.127947674808276R
        '
        'CommerceHeaderNo
        '
        Me.CommerceHeaderNo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CommerceHeaderNo.Multiline = True
        Me.CommerceHeaderNo.Name = "CommerceHeaderNo"
        Me.CommerceHeaderNo.StylePriority.UseFont = False
        Me.CommerceHeaderNo.StylePriority.UseTextAlignment = False
        Me.CommerceHeaderNo.Text = "ت.م"
        Me.CommerceHeaderNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceHeaderNo.Weight = 32.0R
        '
        'CommerceHeaderDescription
        '
        Me.CommerceHeaderDescription.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CommerceHeaderDescription.Multiline = True
        Me.CommerceHeaderDescription.Name = "CommerceHeaderDescription"
        Me.CommerceHeaderDescription.StylePriority.UseFont = False
        Me.CommerceHeaderDescription.StylePriority.UseTextAlignment = False
        Me.CommerceHeaderDescription.Text = "الصنف / المصنعية"
        Me.CommerceHeaderDescription.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceHeaderDescription.Weight = 275.0R
        '
        'CommerceHeaderDimensions
        '
        Me.CommerceHeaderDimensions.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CommerceHeaderDimensions.Multiline = True
        Me.CommerceHeaderDimensions.Name = "CommerceHeaderDimensions"
        Me.CommerceHeaderDimensions.StylePriority.UseFont = False
        Me.CommerceHeaderDimensions.StylePriority.UseTextAlignment = False
        Me.CommerceHeaderDimensions.Text = "المقاس سم × العدد"
        Me.CommerceHeaderDimensions.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceHeaderDimensions.Weight = 125.0R
        '
        'CommerceHeaderEdges
        '
        Me.CommerceHeaderEdges.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CommerceHeaderEdges.Multiline = True
        Me.CommerceHeaderEdges.Name = "CommerceHeaderEdges"
        Me.CommerceHeaderEdges.StylePriority.UseFont = False
        Me.CommerceHeaderEdges.StylePriority.UseTextAlignment = False
        Me.CommerceHeaderEdges.Text = "الحواف"
        Me.CommerceHeaderEdges.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceHeaderEdges.Weight = 72.0R
        '
        'CommerceHeaderQuantity
        '
        Me.CommerceHeaderQuantity.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CommerceHeaderQuantity.Multiline = True
        Me.CommerceHeaderQuantity.Name = "CommerceHeaderQuantity"
        Me.CommerceHeaderQuantity.StylePriority.UseFont = False
        Me.CommerceHeaderQuantity.StylePriority.UseTextAlignment = False
        Me.CommerceHeaderQuantity.Text = "الكمية"
        Me.CommerceHeaderQuantity.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceHeaderQuantity.Weight = 92.0R
        '
        'PriceCaption
        '
        Me.PriceCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.PriceCaption.Multiline = True
        Me.PriceCaption.Name = "PriceCaption"
        Me.PriceCaption.StylePriority.UseFont = False
        Me.PriceCaption.StylePriority.UseTextAlignment = False
        Me.PriceCaption.Text = "السعر"
        Me.PriceCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.PriceCaption.Weight = 90.0R
        '
        'GrossCaption
        '
        Me.GrossCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.GrossCaption.Multiline = True
        Me.GrossCaption.Name = "GrossCaption"
        Me.GrossCaption.StylePriority.UseFont = False
        Me.GrossCaption.StylePriority.UseTextAlignment = False
        Me.GrossCaption.Text = "الإجمالي"
        Me.GrossCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.GrossCaption.Weight = 101.0R
        '
        'OperationHeader
        '
        Me.OperationHeader.Name = "OperationHeader"
        Me.OperationHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.OperationHeader.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.OperationHeader.SizeF = New System.Drawing.SizeF(787.0!, 30.0!)
        Me.OperationHeader.Visible = False
        Me.OperationHeader.StylePriority.UseFont = False
        Me.OperationHeader.StylePriority.UseTextAlignment = False
        Me.OperationHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'OperationHeader
        '
        Me.OperationHeader.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.OperationHeaderRow})
        '
        'OperationHeaderRow
        '
        Me.OperationHeaderRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.OperationHeaderRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.OperationHeaderNo, Me.OperationHeaderDescription, Me.OperationHeaderDimensions, Me.OperationHeaderEdges, Me.OperationHeaderWorker, Me.OperationHeaderQuantity})
        Me.OperationHeaderRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.OperationHeaderRow.Name = "OperationHeaderRow"
        Me.OperationHeaderRow.StylePriority.UseBackColor = False
        Me.OperationHeaderRow.StylePriority.UseFont = False
        Me.OperationHeaderRow.Weight = 18.127947674808276R
        '
        'OperationHeaderNo
        '
        Me.OperationHeaderNo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.OperationHeaderNo.Multiline = True
        Me.OperationHeaderNo.Name = "OperationHeaderNo"
        Me.OperationHeaderNo.StylePriority.UseFont = False
        Me.OperationHeaderNo.StylePriority.UseTextAlignment = False
        Me.OperationHeaderNo.Text = "ت.م"
        Me.OperationHeaderNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationHeaderNo.Weight = 32.0R
        '
        'OperationHeaderDescription
        '
        Me.OperationHeaderDescription.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.OperationHeaderDescription.Multiline = True
        Me.OperationHeaderDescription.Name = "OperationHeaderDescription"
        Me.OperationHeaderDescription.StylePriority.UseFont = False
        Me.OperationHeaderDescription.StylePriority.UseTextAlignment = False
        Me.OperationHeaderDescription.Text = "البيان"
        Me.OperationHeaderDescription.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationHeaderDescription.Weight = 282.0R
        '
        'OperationHeaderDimensions
        '
        Me.OperationHeaderDimensions.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.OperationHeaderDimensions.Multiline = True
        Me.OperationHeaderDimensions.Name = "OperationHeaderDimensions"
        Me.OperationHeaderDimensions.StylePriority.UseFont = False
        Me.OperationHeaderDimensions.StylePriority.UseTextAlignment = False
        Me.OperationHeaderDimensions.Text = "المقاس سم × العدد"
        Me.OperationHeaderDimensions.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationHeaderDimensions.Weight = 130.0R
        '
        'OperationHeaderEdges
        '
        Me.OperationHeaderEdges.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.OperationHeaderEdges.Multiline = True
        Me.OperationHeaderEdges.Name = "OperationHeaderEdges"
        Me.OperationHeaderEdges.StylePriority.UseFont = False
        Me.OperationHeaderEdges.StylePriority.UseTextAlignment = False
        Me.OperationHeaderEdges.Text = "الحواف"
        Me.OperationHeaderEdges.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationHeaderEdges.Weight = 110.0R
        '
        'OperationHeaderWorker
        '
        Me.OperationHeaderWorker.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.OperationHeaderWorker.Multiline = True
        Me.OperationHeaderWorker.Name = "OperationHeaderWorker"
        Me.OperationHeaderWorker.StylePriority.UseFont = False
        Me.OperationHeaderWorker.StylePriority.UseTextAlignment = False
        Me.OperationHeaderWorker.Text = "الفني"
        Me.OperationHeaderWorker.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationHeaderWorker.Weight = 138.0R
        '
        'OperationHeaderQuantity
        '
        Me.OperationHeaderQuantity.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.OperationHeaderQuantity.Multiline = True
        Me.OperationHeaderQuantity.Name = "OperationHeaderQuantity"
        Me.OperationHeaderQuantity.StylePriority.UseFont = False
        Me.OperationHeaderQuantity.StylePriority.UseTextAlignment = False
        Me.OperationHeaderQuantity.Text = "الكمية"
        Me.OperationHeaderQuantity.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationHeaderQuantity.Weight = 95.0R
        '
        'WorkerHeader
        '
        Me.WorkerHeader.Name = "WorkerHeader"
        Me.WorkerHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerHeader.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.WorkerHeader.SizeF = New System.Drawing.SizeF(787.0!, 30.0!)
        Me.WorkerHeader.Visible = False
        Me.WorkerHeader.StylePriority.UseFont = False
        Me.WorkerHeader.StylePriority.UseTextAlignment = False
        Me.WorkerHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'WorkerHeader
        '
        Me.WorkerHeader.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.WorkerHeaderRow})
        '
        'WorkerHeaderRow
        '
        Me.WorkerHeaderRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.WorkerHeaderRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.WorkerHeaderNo, Me.WorkerHeaderDescription, Me.WorkerHeaderDimensions, Me.WorkerHeaderEdges, Me.WorkerHeaderQuantity, Me.WorkerRateCaption, Me.WorkerQuantityCaption, Me.WorkerAmountCaption})
        Me.WorkerHeaderRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.WorkerHeaderRow.Name = "WorkerHeaderRow"
        Me.WorkerHeaderRow.StylePriority.UseBackColor = False
        Me.WorkerHeaderRow.StylePriority.UseFont = False
        Me.WorkerHeaderRow.Weight = 18.127947674808276R
        '
        'WorkerHeaderNo
        '
        Me.WorkerHeaderNo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerHeaderNo.Multiline = True
        Me.WorkerHeaderNo.Name = "WorkerHeaderNo"
        Me.WorkerHeaderNo.StylePriority.UseFont = False
        Me.WorkerHeaderNo.StylePriority.UseTextAlignment = False
        Me.WorkerHeaderNo.Text = "ت.م"
        Me.WorkerHeaderNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerHeaderNo.Weight = 28.0R
        '
        'WorkerHeaderDescription
        '
        Me.WorkerHeaderDescription.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerHeaderDescription.Multiline = True
        Me.WorkerHeaderDescription.Name = "WorkerHeaderDescription"
        Me.WorkerHeaderDescription.StylePriority.UseFont = False
        Me.WorkerHeaderDescription.StylePriority.UseTextAlignment = False
        Me.WorkerHeaderDescription.Text = "البيان"
        Me.WorkerHeaderDescription.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerHeaderDescription.Weight = 221.0R
        '
        'WorkerHeaderDimensions
        '
        Me.WorkerHeaderDimensions.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerHeaderDimensions.Multiline = True
        Me.WorkerHeaderDimensions.Name = "WorkerHeaderDimensions"
        Me.WorkerHeaderDimensions.StylePriority.UseFont = False
        Me.WorkerHeaderDimensions.StylePriority.UseTextAlignment = False
        Me.WorkerHeaderDimensions.Text = "المقاس سم × العدد"
        Me.WorkerHeaderDimensions.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerHeaderDimensions.Weight = 118.0R
        '
        'WorkerHeaderEdges
        '
        Me.WorkerHeaderEdges.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerHeaderEdges.Multiline = True
        Me.WorkerHeaderEdges.Name = "WorkerHeaderEdges"
        Me.WorkerHeaderEdges.StylePriority.UseFont = False
        Me.WorkerHeaderEdges.StylePriority.UseTextAlignment = False
        Me.WorkerHeaderEdges.Text = "الفني"
        Me.WorkerHeaderEdges.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerHeaderEdges.Weight = 132.0R
        '
        'WorkerHeaderQuantity
        '
        Me.WorkerHeaderQuantity.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerHeaderQuantity.Multiline = True
        Me.WorkerHeaderQuantity.Name = "WorkerHeaderQuantity"
        Me.WorkerHeaderQuantity.StylePriority.UseFont = False
        Me.WorkerHeaderQuantity.StylePriority.UseTextAlignment = False
        Me.WorkerHeaderQuantity.Text = "الكمية"
        Me.WorkerHeaderQuantity.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerHeaderQuantity.Weight = 64.0R
        '
        'WorkerRateCaption
        '
        Me.WorkerRateCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerRateCaption.Multiline = True
        Me.WorkerRateCaption.Name = "WorkerRateCaption"
        Me.WorkerRateCaption.StylePriority.UseFont = False
        Me.WorkerRateCaption.StylePriority.UseTextAlignment = False
        Me.WorkerRateCaption.Text = "مبلغ البيع"
        Me.WorkerRateCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerRateCaption.Weight = 68.0R
        '
        'WorkerQuantityCaption
        '
        Me.WorkerQuantityCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerQuantityCaption.Multiline = True
        Me.WorkerQuantityCaption.Name = "WorkerQuantityCaption"
        Me.WorkerQuantityCaption.StylePriority.UseFont = False
        Me.WorkerQuantityCaption.StylePriority.UseTextAlignment = False
        Me.WorkerQuantityCaption.Text = "أجر الفني"
        Me.WorkerQuantityCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerQuantityCaption.Weight = 68.0R
        '
        'WorkerAmountCaption
        '
        Me.WorkerAmountCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerAmountCaption.Multiline = True
        Me.WorkerAmountCaption.Name = "WorkerAmountCaption"
        Me.WorkerAmountCaption.StylePriority.UseFont = False
        Me.WorkerAmountCaption.StylePriority.UseTextAlignment = False
        Me.WorkerAmountCaption.Text = "ربح المصنعية"
        Me.WorkerAmountCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerAmountCaption.Weight = 88.0R
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine2, Me.CommerceHeader, Me.OperationHeader, Me.WorkerHeader})
        '
        'CommerceTable
        '
        Me.CommerceTable.Name = "CommerceTable"
        Me.CommerceTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.CommerceTable.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.CommerceTable.SizeF = New System.Drawing.SizeF(787.0!, 20.0!)
        Me.CommerceTable.OddStyleName = "XrControlStyle1"
        Me.CommerceTable.StylePriority.UseFont = False
        Me.CommerceTable.StylePriority.UseTextAlignment = False
        Me.CommerceTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CommerceTable
        '
        Me.CommerceTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.CommerceTableRow})
        '
        'CommerceTableRow
        '
        Me.CommerceTableRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CommerceNoCell, Me.CommerceDescriptionCell, Me.CommerceDimensionsCell, Me.CommerceEdgesCell, Me.CommerceQuantityCell, Me.PriceCell, Me.GrossCell})
        Me.CommerceTableRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.CommerceTableRow.Name = "CommerceTableRow"
        Me.CommerceTableRow.StylePriority.UseFont = False
        Me.CommerceTableRow.FormattingRules.Add(Me.PieceRule)
        Me.CommerceTableRow.Weight = 12.983954372860392R
        '
        'CommerceNoCell
        '
        Me.CommerceNoCell.Name = "CommerceNoCell"
        Me.CommerceNoCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumRecordNumber()")})
        Me.CommerceNoCell.Multiline = True
        Me.CommerceNoCell.WordWrap = False
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.CommerceNoCell.Summary = XrSummary1
        Me.CommerceNoCell.StylePriority.UseTextAlignment = False
        Me.CommerceNoCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceNoCell.Weight = 32.0R
        '
        'CommerceDescriptionCell
        '
        Me.CommerceDescriptionCell.Name = "CommerceDescriptionCell"
        Me.CommerceDescriptionCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DisplayDescription]")})
        Me.CommerceDescriptionCell.Multiline = True
        Me.CommerceDescriptionCell.CanGrow = True
        Me.CommerceDescriptionCell.StylePriority.UseTextAlignment = False
        Me.CommerceDescriptionCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.CommerceDescriptionCell.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.CommerceDescriptionCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.CommerceDescriptionCell.StylePriority.UseFont = True
        Me.CommerceDescriptionCell.FormattingRules.Add(Me.PieceRule)
        Me.CommerceDescriptionCell.Weight = 275.0R
        '
        'CommerceDimensionsCell
        '
        Me.CommerceDimensionsCell.Name = "CommerceDimensionsCell"
        Me.CommerceDimensionsCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Dimensions]")})
        Me.CommerceDimensionsCell.Multiline = True
        Me.CommerceDimensionsCell.WordWrap = False
        Me.CommerceDimensionsCell.CanGrow = True
        Me.CommerceDimensionsCell.StylePriority.UseTextAlignment = False
        Me.CommerceDimensionsCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceDimensionsCell.Weight = 125.0R
        '
        'CommerceEdgesCell
        '
        Me.CommerceEdgesCell.Name = "CommerceEdgesCell"
        Me.CommerceEdgesCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EdgesWorker]")})
        Me.CommerceEdgesCell.Multiline = True
        Me.CommerceEdgesCell.WordWrap = False
        Me.CommerceEdgesCell.CanGrow = True
        Me.CommerceEdgesCell.StylePriority.UseTextAlignment = False
        Me.CommerceEdgesCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceEdgesCell.Weight = 72.0R
        '
        'CommerceQuantityCell
        '
        Me.CommerceQuantityCell.Name = "CommerceQuantityCell"
        Me.CommerceQuantityCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[QuantityUnit]")})
        Me.CommerceQuantityCell.Multiline = True
        Me.CommerceQuantityCell.WordWrap = False
        Me.CommerceQuantityCell.CanGrow = True
        Me.CommerceQuantityCell.StylePriority.UseTextAlignment = False
        Me.CommerceQuantityCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CommerceQuantityCell.Weight = 92.0R
        '
        'PriceCell
        '
        Me.PriceCell.Name = "PriceCell"
        Me.PriceCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitPrice]")})
        Me.PriceCell.Multiline = True
        Me.PriceCell.WordWrap = False
        Me.PriceCell.StylePriority.UseTextAlignment = False
        Me.PriceCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.PriceCell.TextFormatString = "{0:N3}"
        Me.PriceCell.Weight = 90.0R
        '
        'GrossCell
        '
        Me.GrossCell.Name = "GrossCell"
        Me.GrossCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[GrossAmount]")})
        Me.GrossCell.Multiline = True
        Me.GrossCell.WordWrap = False
        Me.GrossCell.StylePriority.UseTextAlignment = False
        Me.GrossCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.GrossCell.TextFormatString = "{0:N3}"
        Me.GrossCell.Weight = 101.0R
        '
        'CommerceDetail
        '
        Me.CommerceDetail.Controls.Add(Me.CommerceTable)
        '
        'OperationTable
        '
        Me.OperationTable.Name = "OperationTable"
        Me.OperationTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.OperationTable.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.OperationTable.SizeF = New System.Drawing.SizeF(787.0!, 20.0!)
        Me.OperationTable.OddStyleName = "XrControlStyle1"
        Me.OperationTable.StylePriority.UseFont = False
        Me.OperationTable.StylePriority.UseTextAlignment = False
        Me.OperationTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'OperationTable
        '
        Me.OperationTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.OperationTableRow})
        '
        'OperationTableRow
        '
        Me.OperationTableRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.OperationNoCell, Me.OperationDescriptionCell, Me.OperationDimensionsCell, Me.OperationEdgesCell, Me.OperationWorkerCell, Me.OperationQuantityCell})
        Me.OperationTableRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        '
        'PieceRule
        '
        Me.PieceRule.Name = "PieceRule"
        Me.PieceRule.Condition = "[IsPieceRow] = True"
        Me.PieceRule.Formatting.BackColor = System.Drawing.Color.Gainsboro
        Me.PieceRule.Formatting.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.FormattingRuleSheet.Add(Me.PieceRule)
        '
        'OperationTableRow
        '
        Me.OperationTableRow.FormattingRules.Add(Me.PieceRule)
        Me.OperationTableRow.Name = "OperationTableRow"
        Me.OperationTableRow.StylePriority.UseFont = False
        Me.OperationTableRow.Weight = 12.983954372860392R
        '
        'OperationNoCell
        '
        Me.OperationNoCell.Name = "OperationNoCell"
        Me.OperationNoCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumRecordNumber()")})
        Me.OperationNoCell.Multiline = True
        Me.OperationNoCell.WordWrap = False
        XrSummary2.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.OperationNoCell.Summary = XrSummary2
        Me.OperationNoCell.StylePriority.UseTextAlignment = False
        Me.OperationNoCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationNoCell.Weight = 32.0R
        '
        'OperationDescriptionCell
        '
        Me.OperationDescriptionCell.Name = "OperationDescriptionCell"
        Me.OperationDescriptionCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DisplayDescription]")})
        Me.OperationDescriptionCell.Multiline = True
        Me.OperationDescriptionCell.CanGrow = True
        Me.OperationDescriptionCell.StylePriority.UseTextAlignment = False
        Me.OperationDescriptionCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.OperationDescriptionCell.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.OperationDescriptionCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.OperationDescriptionCell.StylePriority.UseFont = True
        Me.OperationDescriptionCell.FormattingRules.Add(Me.PieceRule)
        Me.OperationDescriptionCell.Weight = 282.0R
        '
        'OperationDimensionsCell
        '
        Me.OperationDimensionsCell.Name = "OperationDimensionsCell"
        Me.OperationDimensionsCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Dimensions]")})
        Me.OperationDimensionsCell.Multiline = True
        Me.OperationDimensionsCell.WordWrap = False
        Me.OperationDimensionsCell.CanGrow = True
        Me.OperationDimensionsCell.StylePriority.UseTextAlignment = False
        Me.OperationDimensionsCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationDimensionsCell.Weight = 130.0R
        '
        'OperationEdgesCell
        '
        Me.OperationEdgesCell.Name = "OperationEdgesCell"
        Me.OperationEdgesCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EdgesWorker]")})
        Me.OperationEdgesCell.Multiline = True
        Me.OperationEdgesCell.WordWrap = False
        Me.OperationEdgesCell.CanGrow = True
        Me.OperationEdgesCell.StylePriority.UseTextAlignment = False
        Me.OperationEdgesCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationEdgesCell.Weight = 110.0R
        '
        'OperationWorkerCell
        '
        Me.OperationWorkerCell.Name = "OperationWorkerCell"
        Me.OperationWorkerCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WorkerName]")})
        Me.OperationWorkerCell.Multiline = True
        Me.OperationWorkerCell.CanGrow = True
        Me.OperationWorkerCell.StylePriority.UseTextAlignment = False
        Me.OperationWorkerCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationWorkerCell.Weight = 138.0R
        '
        'OperationQuantityCell
        '
        Me.OperationQuantityCell.Name = "OperationQuantityCell"
        Me.OperationQuantityCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[QuantityUnit]")})
        Me.OperationQuantityCell.Multiline = True
        Me.OperationQuantityCell.WordWrap = False
        Me.OperationQuantityCell.CanGrow = True
        Me.OperationQuantityCell.StylePriority.UseTextAlignment = False
        Me.OperationQuantityCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.OperationQuantityCell.Weight = 95.0R
        '
        'OperationDetail
        '
        Me.OperationDetail.Controls.Add(Me.OperationTable)
        '
        'WorkerPayTable
        '
        Me.WorkerPayTable.Name = "WorkerPayTable"
        Me.WorkerPayTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.WorkerPayTable.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.WorkerPayTable.SizeF = New System.Drawing.SizeF(787.0!, 20.0!)
        Me.WorkerPayTable.OddStyleName = "XrControlStyle1"
        Me.WorkerPayTable.StylePriority.UseFont = False
        Me.WorkerPayTable.StylePriority.UseTextAlignment = False
        Me.WorkerPayTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'WorkerPayTable
        '
        Me.WorkerPayTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.WorkerPayTableRow})
        '
        'WorkerPayTableRow
        '
        Me.WorkerPayTableRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.WorkerNoCell, Me.WorkerDescriptionCell, Me.WorkerDimensionsCell, Me.WorkerEdgesCell, Me.WorkerQuantityUnitCell, Me.WorkerRateCell, Me.WorkerQuantityCell, Me.WorkerAmountCell})
        Me.WorkerPayTableRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.WorkerPayTableRow.Name = "WorkerPayTableRow"
        Me.WorkerPayTableRow.StylePriority.UseFont = False
        Me.WorkerPayTableRow.FormattingRules.Add(Me.PieceRule)
        Me.WorkerPayTableRow.Weight = 12.983954372860392R
        '
        'WorkerNoCell
        '
        Me.WorkerNoCell.Name = "WorkerNoCell"
        Me.WorkerNoCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumRecordNumber()")})
        Me.WorkerNoCell.Multiline = True
        Me.WorkerNoCell.WordWrap = False
        XrSummary3.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.WorkerNoCell.Summary = XrSummary3
        Me.WorkerNoCell.StylePriority.UseTextAlignment = False
        Me.WorkerNoCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerNoCell.Weight = 28.0R
        '
        'WorkerDescriptionCell
        '
        Me.WorkerDescriptionCell.Name = "WorkerDescriptionCell"
        Me.WorkerDescriptionCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DisplayDescription]")})
        Me.WorkerDescriptionCell.Multiline = True
        Me.WorkerDescriptionCell.CanGrow = True
        Me.WorkerDescriptionCell.StylePriority.UseTextAlignment = False
        Me.WorkerDescriptionCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.WorkerDescriptionCell.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.WorkerDescriptionCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.WorkerDescriptionCell.StylePriority.UseFont = True
        Me.WorkerDescriptionCell.FormattingRules.Add(Me.PieceRule)
        Me.WorkerDescriptionCell.Weight = 221.0R
        '
        'WorkerDimensionsCell
        '
        Me.WorkerDimensionsCell.Name = "WorkerDimensionsCell"
        Me.WorkerDimensionsCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Dimensions]")})
        Me.WorkerDimensionsCell.Multiline = True
        Me.WorkerDimensionsCell.WordWrap = False
        Me.WorkerDimensionsCell.CanGrow = True
        Me.WorkerDimensionsCell.StylePriority.UseTextAlignment = False
        Me.WorkerDimensionsCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerDimensionsCell.Weight = 118.0R
        '
        'WorkerEdgesCell
        '
        Me.WorkerEdgesCell.Name = "WorkerEdgesCell"
        Me.WorkerEdgesCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WorkerName]")})
        Me.WorkerEdgesCell.Multiline = True
        Me.WorkerEdgesCell.CanGrow = True
        Me.WorkerEdgesCell.StylePriority.UseTextAlignment = False
        Me.WorkerEdgesCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerEdgesCell.Weight = 132.0R
        '
        'WorkerQuantityUnitCell
        '
        Me.WorkerQuantityUnitCell.Name = "WorkerQuantityUnitCell"
        Me.WorkerQuantityUnitCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[QuantityUnit]")})
        Me.WorkerQuantityUnitCell.Multiline = True
        Me.WorkerQuantityUnitCell.WordWrap = False
        Me.WorkerQuantityUnitCell.CanGrow = True
        Me.WorkerQuantityUnitCell.StylePriority.UseTextAlignment = False
        Me.WorkerQuantityUnitCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerQuantityUnitCell.Weight = 64.0R
        '
        'WorkerRateCell
        '
        Me.WorkerRateCell.Name = "WorkerRateCell"
        Me.WorkerRateCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SaleAmount]")})
        Me.WorkerRateCell.Multiline = True
        Me.WorkerRateCell.WordWrap = False
        Me.WorkerRateCell.CanGrow = True
        Me.WorkerRateCell.StylePriority.UseTextAlignment = False
        Me.WorkerRateCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerRateCell.TextFormatString = "{0:N3}"
        Me.WorkerRateCell.Weight = 68.0R
        '
        'WorkerQuantityCell
        '
        Me.WorkerQuantityCell.Name = "WorkerQuantityCell"
        Me.WorkerQuantityCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WorkerAmount]")})
        Me.WorkerQuantityCell.Multiline = True
        Me.WorkerQuantityCell.WordWrap = False
        Me.WorkerQuantityCell.StylePriority.UseTextAlignment = False
        Me.WorkerQuantityCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerQuantityCell.TextFormatString = "{0:N3}"
        Me.WorkerQuantityCell.Weight = 68.0R
        '
        'WorkerAmountCell
        '
        Me.WorkerAmountCell.Name = "WorkerAmountCell"
        Me.WorkerAmountCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ServiceProfit]")})
        Me.WorkerAmountCell.Multiline = True
        Me.WorkerAmountCell.WordWrap = False
        Me.WorkerAmountCell.StylePriority.UseTextAlignment = False
        Me.WorkerAmountCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerAmountCell.TextFormatString = "{0:N3}"
        Me.WorkerAmountCell.Weight = 88.0R
        '
        'WorkerPayDetail
        '
        Me.WorkerPayDetail.Controls.Add(Me.WorkerPayTable)
        '
        'XrLine1
        '
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(9.916651!, 0!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(767.4118!, 8.0!)
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.Add(Me.XrLine1)
        '
        'XrTable3
        '
        Me.XrTable3.LocationFloat = New DevExpress.Utils.PointFloat(0.08341408!, 0.0!)
        Me.XrTable3.Name = "XrTable3"
        Me.XrTable3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.XrTable3.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow3})
        Me.XrTable3.SizeF = New System.Drawing.SizeF(784.3285!, 81.25!)
        '
        'XrTableRow3
        '
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableTotal})
        Me.XrTableRow3.Name = "XrTableRow3"
        Me.XrTableRow3.Weight = 1.0R
        '
        'XrTableTotal
        '
        Me.XrTableTotal.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel21, Me.XrLabel20, Me.XrLabel14, Me.XrLabelAlkhasm, Me.XrLabelAlsafy, Me.GrossTotalLabel, Me.DiscountTotalLabel, Me.NetTotalLabel})
        Me.XrTableTotal.Multiline = True
        Me.XrTableTotal.Name = "XrTableTotal"
        Me.XrTableTotal.Text = "XrTableTotal"
        Me.XrTableTotal.Weight = 1.0R
        '
        'XrLabel21
        '
        Me.XrLabel21.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel21.LocationFloat = New DevExpress.Utils.PointFloat(4.124207!, 0.0001273155!)
        Me.XrLabel21.Multiline = True
        Me.XrLabel21.Name = "XrLabel21"
        Me.XrLabel21.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel21.SizeF = New System.Drawing.SizeF(101.7992!, 25.0!)
        Me.XrLabel21.StylePriority.UseFont = False
        Me.XrLabel21.Text = "القيمة بالحروف :"
        '
        'XrLabel20
        '
        Me.XrLabel20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?CharTotal")})
        Me.XrLabel20.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(105.9235!, 0.0001273155!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.CanGrow = True
        Me.XrLabel20.WordWrap = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(421.8181!, 25.0!)
        Me.XrLabel20.StylePriority.UseFont = False
        Me.XrLabel20.StylePriority.UseTextAlignment = False
        Me.XrLabel20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel14
        '
        Me.XrLabel14.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(607.7994!, 0.0001220703!)
        Me.XrLabel14.Multiline = True
        Me.XrLabel14.Name = "XrLabel14"
        Me.XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel14.SizeF = New System.Drawing.SizeF(71.3335!, 25.0!)
        Me.XrLabel14.StylePriority.UseFont = False
        Me.XrLabel14.StylePriority.UseTextAlignment = False
        Me.XrLabel14.Text = "الإجـمـالـي :"
        Me.XrLabel14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelAlkhasm
        '
        Me.XrLabelAlkhasm.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelAlkhasm.LocationFloat = New DevExpress.Utils.PointFloat(607.7994!, 25.0!)
        Me.XrLabelAlkhasm.Multiline = True
        Me.XrLabelAlkhasm.Name = "XrLabelAlkhasm"
        Me.XrLabelAlkhasm.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelAlkhasm.SizeF = New System.Drawing.SizeF(71.3335!, 25.0!)
        Me.XrLabelAlkhasm.StylePriority.UseFont = False
        Me.XrLabelAlkhasm.StylePriority.UseTextAlignment = False
        Me.XrLabelAlkhasm.Text = "الـخـصـم :"
        Me.XrLabelAlkhasm.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelAlsafy
        '
        Me.XrLabelAlsafy.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelAlsafy.LocationFloat = New DevExpress.Utils.PointFloat(607.7994!, 49.99976!)
        Me.XrLabelAlsafy.Multiline = True
        Me.XrLabelAlsafy.Name = "XrLabelAlsafy"
        Me.XrLabelAlsafy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelAlsafy.SizeF = New System.Drawing.SizeF(71.3335!, 24.99999!)
        Me.XrLabelAlsafy.StylePriority.UseFont = False
        Me.XrLabelAlsafy.StylePriority.UseTextAlignment = False
        Me.XrLabelAlsafy.Text = "الـصـافـي :"
        Me.XrLabelAlsafy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'GrossTotalLabel
        '
        Me.GrossTotalLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?GrossTotal")})
        Me.GrossTotalLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.GrossTotalLabel.LocationFloat = New DevExpress.Utils.PointFloat(681.2159!, 0.0!)
        Me.GrossTotalLabel.Multiline = True
        Me.GrossTotalLabel.Name = "GrossTotalLabel"
        Me.GrossTotalLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.GrossTotalLabel.SizeF = New System.Drawing.SizeF(103.0295!, 25.0!)
        Me.GrossTotalLabel.StylePriority.UseFont = False
        Me.GrossTotalLabel.StylePriority.UseTextAlignment = False
        Me.GrossTotalLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.GrossTotalLabel.TextFormatString = "{0:N3}"
        '
        'DiscountTotalLabel
        '
        Me.DiscountTotalLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?DiscountTotal")})
        Me.DiscountTotalLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.DiscountTotalLabel.LocationFloat = New DevExpress.Utils.PointFloat(681.2162!, 25.0!)
        Me.DiscountTotalLabel.Multiline = True
        Me.DiscountTotalLabel.Name = "DiscountTotalLabel"
        Me.DiscountTotalLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.DiscountTotalLabel.SizeF = New System.Drawing.SizeF(103.0294!, 25.0!)
        Me.DiscountTotalLabel.StylePriority.UseFont = False
        Me.DiscountTotalLabel.StylePriority.UseTextAlignment = False
        Me.DiscountTotalLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DiscountTotalLabel.TextFormatString = "{0:N3}"
        '
        'NetTotalLabel
        '
        Me.NetTotalLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?NetTotal")})
        Me.NetTotalLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NetTotalLabel.LocationFloat = New DevExpress.Utils.PointFloat(681.2991!, 50.0!)
        Me.NetTotalLabel.Multiline = True
        Me.NetTotalLabel.Name = "NetTotalLabel"
        Me.NetTotalLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.NetTotalLabel.SizeF = New System.Drawing.SizeF(103.0294!, 25.0!)
        Me.NetTotalLabel.StylePriority.UseFont = False
        Me.NetTotalLabel.StylePriority.UseTextAlignment = False
        Me.NetTotalLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NetTotalLabel.TextFormatString = "{0:N3}"
        '
        'CommerceSummary
        '
        Me.CommerceSummary.Controls.Add(Me.XrTable3)
        '
        'SaleSummaryCaption
        '
        Me.SaleSummaryCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SaleSummaryCaption.LocationFloat = New DevExpress.Utils.PointFloat(617.0!, 2.0!)
        Me.SaleSummaryCaption.Multiline = True
        Me.SaleSummaryCaption.Name = "SaleSummaryCaption"
        Me.SaleSummaryCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.SaleSummaryCaption.SizeF = New System.Drawing.SizeF(170.0!, 22.0!)
        Me.SaleSummaryCaption.StylePriority.UseFont = False
        Me.SaleSummaryCaption.StylePriority.UseTextAlignment = False
        Me.SaleSummaryCaption.Text = "إجمالي مبلغ البيع :"
        Me.SaleSummaryCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'SaleTotalLabel
        '
        Me.SaleTotalLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SaleTotal")})
        Me.SaleTotalLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SaleTotalLabel.LocationFloat = New DevExpress.Utils.PointFloat(514.0!, 2.0!)
        Me.SaleTotalLabel.Multiline = True
        Me.SaleTotalLabel.Name = "SaleTotalLabel"
        Me.SaleTotalLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.SaleTotalLabel.SizeF = New System.Drawing.SizeF(103.0295!, 22.0!)
        Me.SaleTotalLabel.StylePriority.UseFont = False
        Me.SaleTotalLabel.StylePriority.UseTextAlignment = False
        Me.SaleTotalLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.SaleTotalLabel.TextFormatString = "{0:N3}"
        '
        'WorkerSummaryCaption
        '
        Me.WorkerSummaryCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerSummaryCaption.LocationFloat = New DevExpress.Utils.PointFloat(318.0!, 2.0!)
        Me.WorkerSummaryCaption.Multiline = True
        Me.WorkerSummaryCaption.Name = "WorkerSummaryCaption"
        Me.WorkerSummaryCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.WorkerSummaryCaption.SizeF = New System.Drawing.SizeF(190.0!, 22.0!)
        Me.WorkerSummaryCaption.StylePriority.UseFont = False
        Me.WorkerSummaryCaption.StylePriority.UseTextAlignment = False
        Me.WorkerSummaryCaption.Text = "إجمالي استحقاقات الفنيين :"
        Me.WorkerSummaryCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'WorkerTotalLabel
        '
        Me.WorkerTotalLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?WorkerTotal")})
        Me.WorkerTotalLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerTotalLabel.LocationFloat = New DevExpress.Utils.PointFloat(215.0!, 2.0!)
        Me.WorkerTotalLabel.Multiline = True
        Me.WorkerTotalLabel.Name = "WorkerTotalLabel"
        Me.WorkerTotalLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.WorkerTotalLabel.SizeF = New System.Drawing.SizeF(103.0295!, 22.0!)
        Me.WorkerTotalLabel.StylePriority.UseFont = False
        Me.WorkerTotalLabel.StylePriority.UseTextAlignment = False
        Me.WorkerTotalLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerTotalLabel.TextFormatString = "{0:N3}"
        '
        'WorkerSummary
        '
        Me.WorkerSummary.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.SaleSummaryCaption, Me.SaleTotalLabel, Me.WorkerSummaryCaption, Me.WorkerTotalLabel})
        '
        'XrNote
        '
        Me.XrNote.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?InvoiceNote")})
        Me.XrNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrNote.LocationFloat = New DevExpress.Utils.PointFloat(5.5631E-05!, 10.0!)
        Me.XrNote.Multiline = True
        Me.XrNote.CanGrow = True
        Me.XrNote.Name = "XrNote"
        Me.XrNote.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrNote.SizeF = New System.Drawing.SizeF(787.0!, 25.00002!)
        Me.XrNote.StylePriority.UseFont = False
        Me.XrNote.StylePriority.UseTextAlignment = False
        Me.XrNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel2
        '
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Note")})
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(2.541687!, 60.0!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(784.4583!, 25.0!)
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.StylePriority.UseTextAlignment = False
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'BarCode_label
        '
        Me.BarCode_label.AutoModule = True
        Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?QrText")})
        Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!)
        Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(10.16711!, 100.0!)
        Me.BarCode_label.Name = "BarCode_label"
        Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.BarCode_label.ShowText = False
        Me.BarCode_label.SizeF = New System.Drawing.SizeF(108.4229!, 91.29518!)
        Me.BarCode_label.StylePriority.UseFont = False
        Me.BarCode_label.StylePriority.UseTextAlignment = False
        Me.BarCode_label.Symbology = QRCodeGS1Generator1
        Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabelUserSing
        '
        Me.XrLabelUserSing.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Underline)
        Me.XrLabelUserSing.LocationFloat = New DevExpress.Utils.PointFloat(572.4064!, 136.6!)
        Me.XrLabelUserSing.Multiline = True
        Me.XrLabelUserSing.Name = "XrLabelUserSing"
        Me.XrLabelUserSing.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelUserSing.SizeF = New System.Drawing.SizeF(98.28372!, 38.62497!)
        Me.XrLabelUserSing.StylePriority.UseFont = False
        Me.XrLabelUserSing.StylePriority.UseTextAlignment = False
        Me.XrLabelUserSing.Text = "الـتـوقـيـع والـخـتـم "
        Me.XrLabelUserSing.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'EdgeLegend
        '
        Me.EdgeLegend.Name = "EdgeLegend"
        Me.EdgeLegend.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.EdgeLegend.LocationFloat = New DevExpress.Utils.PointFloat(130.0!, 100.0!)
        Me.EdgeLegend.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.EdgeLegend.SizeF = New System.Drawing.SizeF(300.0!, 20.0!)
        Me.EdgeLegend.StylePriority.UseFont = False
        Me.EdgeLegend.StylePriority.UseTextAlignment = False
        Me.EdgeLegend.Text = "ط = طول، ع = عرض"
        Me.EdgeLegend.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.EdgeLegend.Visible = False
        '
        'DocumentFooter
        '
        Me.DocumentFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrNote, Me.XrLabel2, Me.BarCode_label, Me.XrLabelUserSing, Me.EdgeLegend})
        '
        'XrLabel3
        '
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(2.541687!, 10.00029!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "LblVelratoBrand"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(413.3892!, 18.83338!)
        Me.XrLabel3.LockedInUserDesigner = True
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.StylePriority.UseTextAlignment = False
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel3.Text = "https://www.vendor.example/page"
        '
        'XrPageInfo1
        '
        Me.XrPageInfo1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(415.9309!, 10.00002!)
        Me.XrPageInfo1.Name = "XrPageInfo1"
        Me.XrPageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo1.SizeF = New System.Drawing.SizeF(72.22659!, 18.83335!)
        Me.XrPageInfo1.StylePriority.UseFont = False
        Me.XrPageInfo1.TextFormatString = "{0} / {1}"
        '
        'XrLabel22
        '
        Me.XrLabel22.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(492.0493!, 10.0!)
        Me.XrLabel22.Multiline = True
        Me.XrLabel22.Name = "XrLabel22"
        Me.XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel22.SizeF = New System.Drawing.SizeF(79.18625!, 18.83338!)
        Me.XrLabel22.StylePriority.UseFont = False
        Me.XrLabel22.Text = "اسم المستخدم :"
        '
        'XrLabel37
        '
        Me.XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        Me.XrLabel37.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(571.2355!, 10.00002!)
        Me.XrLabel37.Multiline = True
        Me.XrLabel37.Name = "XrLabel37"
        Me.XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel37.SizeF = New System.Drawing.SizeF(92.48508!, 18.83334!)
        Me.XrLabel37.StylePriority.UseFont = False
        Me.XrLabel37.StylePriority.UseTextAlignment = False
        Me.XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(663.7975!, 10.00034!)
        Me.XrPageInfo2.Name = "XrPageInfo2"
        Me.XrPageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo2.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.XrPageInfo2.SizeF = New System.Drawing.SizeF(113.2025!, 18.83335!)
        Me.XrPageInfo2.StylePriority.UseFont = False
        Me.XrPageInfo2.TextFormatString = "{0:HH:mm:ss dd-MM-yyyy}"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel3, Me.XrLabel22, Me.XrLabel37, Me.XrPageInfo2, Me.XrPageInfo1})
        '
        'FatoraTitel
        '
        Me.FatoraTitel.AllowNull = True
        Me.FatoraTitel.Description = "عنوان الفاتورة"
        Me.FatoraTitel.Name = "FatoraTitel"
        Me.FatoraTitel.Visible = False
        '
        'FatoraSubTitel
        '
        Me.FatoraSubTitel.AllowNull = True
        Me.FatoraSubTitel.Description = "عنوان الفاتورة الفرعي"
        Me.FatoraSubTitel.Name = "FatoraSubTitel"
        Me.FatoraSubTitel.Visible = False
        '
        'Adress
        '
        Me.Adress.AllowNull = True
        Me.Adress.Description = "Adress"
        Me.Adress.Name = "Adress"
        Me.Adress.Visible = False
        '
        'FatoraTitel_2
        '
        Me.FatoraTitel_2.AllowNull = True
        Me.FatoraTitel_2.Description = "FatoraTitel_2"
        Me.FatoraTitel_2.Name = "FatoraTitel_2"
        Me.FatoraTitel_2.Visible = False
        '
        'FatoraSubTitel_2
        '
        Me.FatoraSubTitel_2.AllowNull = True
        Me.FatoraSubTitel_2.Description = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Name = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Visible = False
        '
        'Adress_2
        '
        Me.Adress_2.AllowNull = True
        Me.Adress_2.Description = "Adress_2"
        Me.Adress_2.Name = "Adress_2"
        Me.Adress_2.Visible = False
        '
        'ReportTitle
        '
        Me.ReportTitle.Name = "ReportTitle"
        Me.ReportTitle.Visible = False
        Me.ReportTitle.Type = GetType(String)
        Me.ReportTitle.Value = String.Empty
        '
        'InvoiceNumber
        '
        Me.InvoiceNumber.Name = "InvoiceNumber"
        Me.InvoiceNumber.Visible = False
        Me.InvoiceNumber.Type = GetType(String)
        Me.InvoiceNumber.Value = String.Empty
        '
        'InvoiceDate
        '
        Me.InvoiceDate.Name = "InvoiceDate"
        Me.InvoiceDate.Visible = False
        Me.InvoiceDate.Type = GetType(String)
        Me.InvoiceDate.Value = String.Empty
        '
        'CustomerName
        '
        Me.CustomerName.Name = "CustomerName"
        Me.CustomerName.Visible = False
        Me.CustomerName.Type = GetType(String)
        Me.CustomerName.Value = String.Empty
        '
        'CurrencyName
        '
        Me.CurrencyName.Name = "CurrencyName"
        Me.CurrencyName.Visible = False
        Me.CurrencyName.Type = GetType(String)
        Me.CurrencyName.Value = String.Empty
        '
        'InvoiceNote
        '
        Me.InvoiceNote.Name = "InvoiceNote"
        Me.InvoiceNote.Visible = False
        Me.InvoiceNote.Type = GetType(String)
        Me.InvoiceNote.Value = String.Empty
        '
        'Note
        '
        Me.Note.Name = "Note"
        Me.Note.Visible = False
        Me.Note.Type = GetType(String)
        Me.Note.Value = String.Empty
        '
        'CharTotal
        '
        Me.CharTotal.Name = "CharTotal"
        Me.CharTotal.Visible = False
        Me.CharTotal.Type = GetType(String)
        Me.CharTotal.Value = String.Empty
        '
        'QrText
        '
        Me.QrText.Name = "QrText"
        Me.QrText.Visible = False
        Me.QrText.Type = GetType(String)
        Me.QrText.Value = String.Empty
        '
        'UserName
        '
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        Me.UserName.Type = GetType(String)
        Me.UserName.Value = String.Empty
        '
        'GrossTotal
        '
        Me.GrossTotal.Name = "GrossTotal"
        Me.GrossTotal.Visible = False
        Me.GrossTotal.Type = GetType(Decimal)
        Me.GrossTotal.Value = 0D
        '
        'DiscountTotal
        '
        Me.DiscountTotal.Name = "DiscountTotal"
        Me.DiscountTotal.Visible = False
        Me.DiscountTotal.Type = GetType(Decimal)
        Me.DiscountTotal.Value = 0D
        '
        'NetTotal
        '
        Me.NetTotal.Name = "NetTotal"
        Me.NetTotal.Visible = False
        Me.NetTotal.Type = GetType(Decimal)
        Me.NetTotal.Value = 0D
        '
        'WorkerTotal
        '
        Me.WorkerTotal.Name = "WorkerTotal"
        Me.WorkerTotal.Visible = False
        Me.WorkerTotal.Type = GetType(Decimal)
        Me.WorkerTotal.Value = 0D
        '
        'SaleTotal
        '
        Me.SaleTotal.Name = "SaleTotal"
        Me.SaleTotal.Visible = False
        Me.SaleTotal.Type = GetType(Decimal)
        Me.SaleTotal.Value = 0D
        '
        'RptMarbleInvoice
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageHeader, Me.PageFooter, Me.ReportFooter})
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FatoraTitel, Me.FatoraSubTitel, Me.Adress, Me.FatoraTitel_2, Me.FatoraSubTitel_2, Me.Adress_2, Me.ReportTitle, Me.InvoiceNumber, Me.InvoiceDate, Me.CustomerName, Me.CurrencyName, Me.InvoiceNote, Me.Note, Me.CharTotal, Me.QrText, Me.UserName, Me.GrossTotal, Me.DiscountTotal, Me.NetTotal, Me.WorkerTotal, Me.SaleTotal})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.RequestParameters = False
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1, Me.XrControlStyle2, Me.XrControlStyle3})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        CType(Me.CommerceHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OperationHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CommerceTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OperationTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkerPayTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
