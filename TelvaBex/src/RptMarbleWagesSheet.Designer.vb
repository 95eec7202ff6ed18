<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptMarbleWagesSheet
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary2 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.WagesReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.WagesDetail = New DevExpress.XtraReports.UI.DetailBand()
        Me.StatisticsReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.StatisticsHeader = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.StatisticsDetail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.LblCompany = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblCompany2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblSubTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblSubTitle2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblAddress = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblAddress2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblCustomer = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblDate = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblCurrency = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblTechnician = New DevExpress.XtraReports.UI.XRLabel()
        Me.HeaderLine = New DevExpress.XtraReports.UI.XRLine()
        Me.WagesHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.WagesHeaderRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.HdrNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrDescription = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrPiece = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrCategory = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrRate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrAmount = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WagesTable = New DevExpress.XtraReports.UI.XRTable()
        Me.WagesTableRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CellNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellDescription = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellPiece = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellCategory = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellRate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellAmount = New DevExpress.XtraReports.UI.XRTableCell()
        Me.StatisticsTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.StatisticsHeaderTable = New DevExpress.XtraReports.UI.XRTable()
        Me.StatisticsHeaderRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.StatHdrCategory = New DevExpress.XtraReports.UI.XRTableCell()
        Me.StatHdrQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.StatHdrAmount = New DevExpress.XtraReports.UI.XRTableCell()
        Me.StatisticsTable = New DevExpress.XtraReports.UI.XRTable()
        Me.StatisticsTableRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.StatCategory = New DevExpress.XtraReports.UI.XRTableCell()
        Me.StatQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.StatAmount = New DevExpress.XtraReports.UI.XRTableCell()
        Me.FooterLine = New DevExpress.XtraReports.UI.XRLine()
        Me.TotalCaption = New DevExpress.XtraReports.UI.XRLabel()
        Me.TotalValue = New DevExpress.XtraReports.UI.XRLabel()
        Me.WordsCaption = New DevExpress.XtraReports.UI.XRLabel()
        Me.WordsValue = New DevExpress.XtraReports.UI.XRLabel()
        Me.EdgeLegend = New DevExpress.XtraReports.UI.XRLabel()
        Me.SignatureTechnician = New DevExpress.XtraReports.UI.XRLabel()
        Me.SignatureOfficial = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblVelratoBrand = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageNumberInfo = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.UserCaption = New DevExpress.XtraReports.UI.XRLabel()
        Me.UserValue = New DevExpress.XtraReports.UI.XRLabel()
        Me.PrintTime = New DevExpress.XtraReports.UI.XRPageInfo()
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
        Me.TechnicianCaption = New DevExpress.XtraReports.Parameters.Parameter()
        Me.CharTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.WagesTotal = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.WagesHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WagesTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatisticsHeaderTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatisticsTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.HeightF = 20.0!
        '
        'BottomMargin
        '
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.HeightF = 20.0!
        '
        'ReportHeader
        '
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.HeightF = 262.0!
        '
        'PageHeader
        '
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.HeightF = 44.0!
        '
        'Detail
        '
        Me.Detail.Name = "Detail"
        Me.Detail.HeightF = 0.0!
        '
        'WagesReport
        '
        Me.WagesReport.Name = "WagesReport"
        Me.WagesReport.Level = 0
        '
        'WagesDetail
        '
        Me.WagesDetail.Name = "WagesDetail"
        Me.WagesDetail.HeightF = 20.0!
        Me.WagesDetail.StylePriority.UseTextAlignment = False
        Me.WagesDetail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WagesReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.WagesDetail})
        '
        'StatisticsReport
        '
        Me.StatisticsReport.Name = "StatisticsReport"
        Me.StatisticsReport.Level = 1
        Me.StatisticsReport.Visible = False
        '
        'StatisticsHeader
        '
        Me.StatisticsHeader.Name = "StatisticsHeader"
        Me.StatisticsHeader.HeightF = 62.0!
        '
        'StatisticsDetail
        '
        Me.StatisticsDetail.Name = "StatisticsDetail"
        Me.StatisticsDetail.HeightF = 20.0!
        Me.StatisticsReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.StatisticsDetail, Me.StatisticsHeader})
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.HeightF = 190.0!
        '
        'PageFooter
        '
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.HeightF = 38.0!
        '
        'XrControlStyle1
        '
        Me.XrControlStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrControlStyle1.Name = "XrControlStyle1"
        Me.XrControlStyle1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'Logo
        '
        Me.Logo.Name = "Logo"
        Me.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(4.374496!, 10.00002!)
        Me.Logo.SizeF = New System.Drawing.SizeF(780.0372!, 97.4584!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'LblCompany
        '
        Me.LblCompany.Name = "LblCompany"
        Me.LblCompany.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.LblCompany.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCompany.LocationFloat = New DevExpress.Utils.PointFloat(4.207331!, 10.00002!)
        Me.LblCompany.Multiline = True
        Me.LblCompany.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblCompany.SizeF = New System.Drawing.SizeF(761.933!, 37.58334!)
        Me.LblCompany.StylePriority.UseFont = False
        Me.LblCompany.StylePriority.UseTextAlignment = False
        Me.LblCompany.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblCompany2
        '
        Me.LblCompany2.Name = "LblCompany2"
        Me.LblCompany2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2")})
        Me.LblCompany2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCompany2.LocationFloat = New DevExpress.Utils.PointFloat(30.55156!, 10.00002!)
        Me.LblCompany2.Multiline = True
        Me.LblCompany2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblCompany2.SizeF = New System.Drawing.SizeF(756.2814!, 37.58334!)
        Me.LblCompany2.StylePriority.UseFont = False
        Me.LblCompany2.StylePriority.UseTextAlignment = False
        Me.LblCompany2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'LblSubTitle
        '
        Me.LblSubTitle.Name = "LblSubTitle"
        Me.LblSubTitle.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel")})
        Me.LblSubTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSubTitle.LocationFloat = New DevExpress.Utils.PointFloat(4.291134!, 52.58334!)
        Me.LblSubTitle.Multiline = True
        Me.LblSubTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblSubTitle.SizeF = New System.Drawing.SizeF(761.9328!, 23.74998!)
        Me.LblSubTitle.StylePriority.UseFont = False
        Me.LblSubTitle.StylePriority.UseTextAlignment = False
        Me.LblSubTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblSubTitle2
        '
        Me.LblSubTitle2.Name = "LblSubTitle2"
        Me.LblSubTitle2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2")})
        Me.LblSubTitle2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSubTitle2.LocationFloat = New DevExpress.Utils.PointFloat(30.63518!, 52.58334!)
        Me.LblSubTitle2.Multiline = True
        Me.LblSubTitle2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblSubTitle2.SizeF = New System.Drawing.SizeF(756.2814!, 23.74998!)
        Me.LblSubTitle2.StylePriority.UseFont = False
        Me.LblSubTitle2.StylePriority.UseTextAlignment = False
        Me.LblSubTitle2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'LblAddress
        '
        Me.LblAddress.Name = "LblAddress"
        Me.LblAddress.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress")})
        Me.LblAddress.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAddress.LocationFloat = New DevExpress.Utils.PointFloat(4.374493!, 80.33333!)
        Me.LblAddress.Multiline = True
        Me.LblAddress.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblAddress.SizeF = New System.Drawing.SizeF(761.933!, 27.12505!)
        Me.LblAddress.StylePriority.UseFont = False
        Me.LblAddress.StylePriority.UseTextAlignment = False
        Me.LblAddress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblAddress2
        '
        Me.LblAddress2.Name = "LblAddress2"
        Me.LblAddress2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2")})
        Me.LblAddress2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAddress2.LocationFloat = New DevExpress.Utils.PointFloat(30.71874!, 80.33333!)
        Me.LblAddress2.Multiline = True
        Me.LblAddress2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblAddress2.SizeF = New System.Drawing.SizeF(756.2813!, 27.12505!)
        Me.LblAddress2.StylePriority.UseFont = False
        Me.LblAddress2.StylePriority.UseTextAlignment = False
        Me.LblAddress2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'LblTitle
        '
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitle + ' رقــم: ' + ?InvoiceNumber")})
        Me.LblTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblTitle.LocationFloat = New DevExpress.Utils.PointFloat(4.290939!, 126.7918!)
        Me.LblTitle.Multiline = True
        Me.LblTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblTitle.SizeF = New System.Drawing.SizeF(780.0!, 50.00002!)
        Me.LblTitle.StylePriority.UseFont = False
        Me.LblTitle.StylePriority.UseTextAlignment = False
        Me.LblTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblCustomer
        '
        Me.LblCustomer.Name = "LblCustomer"
        Me.LblCustomer.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'اسـم الحســـاب : ' + ?CustomerName")})
        Me.LblCustomer.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCustomer.LocationFloat = New DevExpress.Utils.PointFloat(2.541676!, 189.2918!)
        Me.LblCustomer.Multiline = True
        Me.LblCustomer.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblCustomer.SizeF = New System.Drawing.SizeF(484.6583!, 31.25005!)
        Me.LblCustomer.StylePriority.UseFont = False
        Me.LblCustomer.StylePriority.UseTextAlignment = False
        Me.LblCustomer.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblDate
        '
        Me.LblDate.Name = "LblDate"
        Me.LblDate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?InvoiceDate")})
        Me.LblDate.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDate.LocationFloat = New DevExpress.Utils.PointFloat(487.2!, 189.2918!)
        Me.LblDate.Multiline = True
        Me.LblDate.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblDate.SizeF = New System.Drawing.SizeF(180.0!, 31.25005!)
        Me.LblDate.StylePriority.UseFont = False
        Me.LblDate.StylePriority.UseTextAlignment = False
        Me.LblDate.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblCurrency
        '
        Me.LblCurrency.Name = "LblCurrency"
        Me.LblCurrency.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'العملة: ' + ?CurrencyName")})
        Me.LblCurrency.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCurrency.LocationFloat = New DevExpress.Utils.PointFloat(669.2!, 189.2918!)
        Me.LblCurrency.Multiline = True
        Me.LblCurrency.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblCurrency.SizeF = New System.Drawing.SizeF(118.0!, 31.25005!)
        Me.LblCurrency.StylePriority.UseFont = False
        Me.LblCurrency.StylePriority.UseTextAlignment = False
        Me.LblCurrency.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblTechnician
        '
        Me.LblTechnician.Name = "LblTechnician"
        Me.LblTechnician.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الفني : ' + ?TechnicianCaption")})
        Me.LblTechnician.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblTechnician.LocationFloat = New DevExpress.Utils.PointFloat(2.541676!, 224.0!)
        Me.LblTechnician.Multiline = True
        Me.LblTechnician.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblTechnician.SizeF = New System.Drawing.SizeF(784.6583!, 31.25005!)
        Me.LblTechnician.StylePriority.UseFont = False
        Me.LblTechnician.StylePriority.UseTextAlignment = False
        Me.LblTechnician.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.Logo, Me.LblCompany, Me.LblCompany2, Me.LblSubTitle, Me.LblSubTitle2, Me.LblAddress, Me.LblAddress2, Me.LblTitle, Me.LblCustomer, Me.LblDate, Me.LblCurrency, Me.LblTechnician})
        '
        'HeaderLine
        '
        Me.HeaderLine.Name = "HeaderLine"
        Me.HeaderLine.LocationFloat = New DevExpress.Utils.PointFloat(9.916603!, 2.0!)
        Me.HeaderLine.SizeF = New System.Drawing.SizeF(767.4118!, 8.000002!)
        '
        'WagesHeader
        '
        Me.WagesHeader.Name = "WagesHeader"
        Me.WagesHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WagesHeader.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.0!)
        Me.WagesHeader.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.WagesHeader.StylePriority.UseFont = False
        Me.WagesHeader.StylePriority.UseTextAlignment = False
        Me.WagesHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WagesHeader.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.WagesHeaderRow})
        '
        'WagesHeaderRow
        '
        Me.WagesHeaderRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.WagesHeaderRow.Name = "WagesHeaderRow"
        Me.WagesHeaderRow.StylePriority.UseBackColor = False
        Me.WagesHeaderRow.Weight = 1.0R
        Me.WagesHeaderRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.HdrNo, Me.HdrDescription, Me.HdrPiece, Me.HdrEdges, Me.HdrQuantity, Me.HdrCategory, Me.HdrRate, Me.HdrAmount})
        '
        'HdrNo
        '
        Me.HdrNo.Name = "HdrNo"
        Me.HdrNo.Text = "ت.م"
        Me.HdrNo.Weight = 32.0R
        '
        'HdrDescription
        '
        Me.HdrDescription.Name = "HdrDescription"
        Me.HdrDescription.Text = "البيان"
        Me.HdrDescription.Weight = 230.0R
        '
        'HdrPiece
        '
        Me.HdrPiece.Name = "HdrPiece"
        Me.HdrPiece.Text = "الفني"
        Me.HdrPiece.Weight = 120.0R
        '
        'HdrEdges
        '
        Me.HdrEdges.Name = "HdrEdges"
        Me.HdrEdges.Text = "الحواف"
        Me.HdrEdges.Weight = 80.0R
        '
        'HdrQuantity
        '
        Me.HdrQuantity.Name = "HdrQuantity"
        Me.HdrQuantity.Text = "الكمية"
        Me.HdrQuantity.Weight = 90.0R
        '
        'HdrCategory
        '
        Me.HdrCategory.Name = "HdrCategory"
        Me.HdrCategory.Text = "التصنيف"
        Me.HdrCategory.Weight = 65.0R
        '
        'HdrRate
        '
        Me.HdrRate.Name = "HdrRate"
        Me.HdrRate.Text = "السعر"
        Me.HdrRate.Weight = 85.0R
        '
        'HdrAmount
        '
        Me.HdrAmount.Name = "HdrAmount"
        Me.HdrAmount.Text = "المستحق"
        Me.HdrAmount.Weight = 85.0R
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.HeaderLine, Me.WagesHeader})
        '
        'WagesTable
        '
        Me.WagesTable.Name = "WagesTable"
        Me.WagesTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.WagesTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.WagesTable.SizeF = New System.Drawing.SizeF(787.0!, 20.0!)
        Me.WagesTable.OddStyleName = "XrControlStyle1"
        Me.WagesTable.StylePriority.UseFont = False
        Me.WagesTable.StylePriority.UseTextAlignment = False
        Me.WagesTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WagesTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.WagesTableRow})
        '
        'WagesTableRow
        '
        Me.WagesTableRow.Name = "WagesTableRow"
        Me.WagesTableRow.Weight = 1.0R
        Me.WagesTableRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellNo, Me.CellDescription, Me.CellPiece, Me.CellEdges, Me.CellQuantity, Me.CellCategory, Me.CellRate, Me.CellAmount})
        '
        'CellNo
        '
        Me.CellNo.Name = "CellNo"
        Me.CellNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumRecordNumber()")})
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.CellNo.Summary = XrSummary1
        Me.CellNo.Weight = 32.0R
        '
        'CellDescription
        '
        Me.CellDescription.Name = "CellDescription"
        Me.CellDescription.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DisplayDescription]")})
        Me.CellDescription.Multiline = True
        Me.CellDescription.CanGrow = True
        Me.CellDescription.StylePriority.UseTextAlignment = False
        Me.CellDescription.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.CellDescription.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.CellDescription.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.CellDescription.StylePriority.UseFont = True
        Me.CellDescription.Weight = 230.0R
        '
        'CellPiece
        '
        Me.CellPiece.Name = "CellPiece"
        Me.CellPiece.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WorkerName]")})
        Me.CellPiece.Multiline = True
        Me.CellPiece.WordWrap = False
        Me.CellPiece.Weight = 120.0R
        '
        'CellEdges
        '
        Me.CellEdges.Name = "CellEdges"
        Me.CellEdges.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Edges]")})
        Me.CellEdges.Multiline = True
        Me.CellEdges.WordWrap = False
        Me.CellEdges.CanGrow = True
        Me.CellEdges.Weight = 80.0R
        '
        'CellQuantity
        '
        Me.CellQuantity.Name = "CellQuantity"
        Me.CellQuantity.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[QuantityUnit]")})
        Me.CellQuantity.Multiline = True
        Me.CellQuantity.WordWrap = False
        Me.CellQuantity.CanGrow = True
        Me.CellQuantity.Weight = 90.0R
        '
        'CellCategory
        '
        Me.CellCategory.Name = "CellCategory"
        Me.CellCategory.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Category]")})
        Me.CellCategory.Multiline = True
        Me.CellCategory.WordWrap = False
        Me.CellCategory.CanGrow = True
        Me.CellCategory.Weight = 65.0R
        '
        'CellRate
        '
        Me.CellRate.Name = "CellRate"
        Me.CellRate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[RateText]")})
        Me.CellRate.Multiline = True
        Me.CellRate.WordWrap = False
        Me.CellRate.CanGrow = True
        Me.CellRate.Weight = 85.0R
        '
        'CellAmount
        '
        Me.CellAmount.Name = "CellAmount"
        Me.CellAmount.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Amount]")})
        Me.CellAmount.Multiline = True
        Me.CellAmount.WordWrap = False
        Me.CellAmount.TextFormatString = "{0:N3}"
        Me.CellAmount.Weight = 85.0R
        '
        'WagesDetail
        '
        Me.WagesDetail.Controls.Add(Me.WagesTable)
        '
        'StatisticsTitle
        '
        Me.StatisticsTitle.Name = "StatisticsTitle"
        Me.StatisticsTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.StatisticsTitle.LocationFloat = New DevExpress.Utils.PointFloat(2.541676!, 8.0!)
        Me.StatisticsTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.StatisticsTitle.SizeF = New System.Drawing.SizeF(784.6583!, 24.0!)
        Me.StatisticsTitle.StylePriority.UseFont = False
        Me.StatisticsTitle.StylePriority.UseTextAlignment = False
        Me.StatisticsTitle.Text = "إحصائيات الفاتورة حسب التصنيف"
        Me.StatisticsTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'StatisticsHeaderTable
        '
        Me.StatisticsHeaderTable.Name = "StatisticsHeaderTable"
        Me.StatisticsHeaderTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.StatisticsHeaderTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 36.0!)
        Me.StatisticsHeaderTable.SizeF = New System.Drawing.SizeF(787.0!, 22.0!)
        Me.StatisticsHeaderTable.StylePriority.UseFont = False
        Me.StatisticsHeaderTable.StylePriority.UseTextAlignment = False
        Me.StatisticsHeaderTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.StatisticsHeaderTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.StatisticsHeaderRow})
        '
        'StatisticsHeaderRow
        '
        Me.StatisticsHeaderRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.StatisticsHeaderRow.Name = "StatisticsHeaderRow"
        Me.StatisticsHeaderRow.StylePriority.UseBackColor = False
        Me.StatisticsHeaderRow.Weight = 1.0R
        Me.StatisticsHeaderRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.StatHdrCategory, Me.StatHdrQuantity, Me.StatHdrAmount})
        '
        'StatHdrCategory
        '
        Me.StatHdrCategory.Name = "StatHdrCategory"
        Me.StatHdrCategory.Text = "التصنيف"
        Me.StatHdrCategory.Weight = 200.0R
        '
        'StatHdrQuantity
        '
        Me.StatHdrQuantity.Name = "StatHdrQuantity"
        Me.StatHdrQuantity.Text = "الكمية"
        Me.StatHdrQuantity.Weight = 380.0R
        '
        'StatHdrAmount
        '
        Me.StatHdrAmount.Name = "StatHdrAmount"
        Me.StatHdrAmount.Text = "المبلغ"
        Me.StatHdrAmount.Weight = 207.0R
        '
        'StatisticsHeader
        '
        Me.StatisticsHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.StatisticsTitle, Me.StatisticsHeaderTable})
        '
        'StatisticsTable
        '
        Me.StatisticsTable.Name = "StatisticsTable"
        Me.StatisticsTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.StatisticsTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.StatisticsTable.SizeF = New System.Drawing.SizeF(787.0!, 20.0!)
        Me.StatisticsTable.OddStyleName = "XrControlStyle1"
        Me.StatisticsTable.StylePriority.UseFont = False
        Me.StatisticsTable.StylePriority.UseTextAlignment = False
        Me.StatisticsTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.StatisticsTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.StatisticsTableRow})
        '
        'StatisticsTableRow
        '
        Me.StatisticsTableRow.Name = "StatisticsTableRow"
        Me.StatisticsTableRow.Weight = 1.0R
        Me.StatisticsTableRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.StatCategory, Me.StatQuantity, Me.StatAmount})
        '
        'StatCategory
        '
        Me.StatCategory.Name = "StatCategory"
        Me.StatCategory.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Category]")})
        Me.StatCategory.Weight = 200.0R
        '
        'StatQuantity
        '
        Me.StatQuantity.Name = "StatQuantity"
        Me.StatQuantity.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[QuantityText]")})
        Me.StatQuantity.Weight = 380.0R
        '
        'StatAmount
        '
        Me.StatAmount.Name = "StatAmount"
        Me.StatAmount.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Amount]")})
        Me.StatAmount.TextFormatString = "{0:N3}"
        Me.StatAmount.Weight = 207.0R
        XrSummary2.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        '
        'StatisticsDetail
        '
        Me.StatisticsDetail.Controls.Add(Me.StatisticsTable)
        '
        'FooterLine
        '
        Me.FooterLine.Name = "FooterLine"
        Me.FooterLine.LocationFloat = New DevExpress.Utils.PointFloat(9.916651!, 0.0!)
        Me.FooterLine.SizeF = New System.Drawing.SizeF(767.4118!, 8.0!)
        '
        'TotalCaption
        '
        Me.TotalCaption.Name = "TotalCaption"
        Me.TotalCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.TotalCaption.LocationFloat = New DevExpress.Utils.PointFloat(608.0!, 12.0!)
        Me.TotalCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.TotalCaption.SizeF = New System.Drawing.SizeF(179.1335!, 28.0!)
        Me.TotalCaption.StylePriority.UseFont = False
        Me.TotalCaption.StylePriority.UseTextAlignment = False
        Me.TotalCaption.Text = "الإجـمـالـي الـعـام :"
        Me.TotalCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'TotalValue
        '
        Me.TotalValue.Name = "TotalValue"
        Me.TotalValue.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?WagesTotal")})
        Me.TotalValue.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.TotalValue.LocationFloat = New DevExpress.Utils.PointFloat(502.0!, 12.0!)
        Me.TotalValue.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.TotalValue.SizeF = New System.Drawing.SizeF(103.0295!, 28.0!)
        Me.TotalValue.StylePriority.UseFont = False
        Me.TotalValue.StylePriority.UseTextAlignment = False
        Me.TotalValue.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.TotalValue.TextFormatString = "{0:N3}"
        '
        'WordsCaption
        '
        Me.WordsCaption.Name = "WordsCaption"
        Me.WordsCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.WordsCaption.LocationFloat = New DevExpress.Utils.PointFloat(683.0!, 46.0!)
        Me.WordsCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.WordsCaption.SizeF = New System.Drawing.SizeF(101.7992!, 25.0!)
        Me.WordsCaption.StylePriority.UseFont = False
        Me.WordsCaption.Text = "القيمة بالحروف :"
        '
        'WordsValue
        '
        Me.WordsValue.Name = "WordsValue"
        Me.WordsValue.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?CharTotal")})
        Me.WordsValue.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WordsValue.LocationFloat = New DevExpress.Utils.PointFloat(4.0!, 46.0!)
        Me.WordsValue.Multiline = True
        Me.WordsValue.CanGrow = True
        Me.WordsValue.WordWrap = True
        Me.WordsValue.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.WordsValue.SizeF = New System.Drawing.SizeF(678.0!, 25.0!)
        Me.WordsValue.StylePriority.UseFont = False
        Me.WordsValue.StylePriority.UseTextAlignment = False
        Me.WordsValue.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'EdgeLegend
        '
        Me.EdgeLegend.Name = "EdgeLegend"
        Me.EdgeLegend.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.EdgeLegend.LocationFloat = New DevExpress.Utils.PointFloat(4.124207!, 82.0!)
        Me.EdgeLegend.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.EdgeLegend.SizeF = New System.Drawing.SizeF(300.0!, 20.0!)
        Me.EdgeLegend.StylePriority.UseFont = False
        Me.EdgeLegend.StylePriority.UseTextAlignment = False
        Me.EdgeLegend.Text = "ط = طول، ع = عرض"
        Me.EdgeLegend.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.EdgeLegend.Visible = False
        '
        'SignatureTechnician
        '
        Me.SignatureTechnician.Name = "SignatureTechnician"
        Me.SignatureTechnician.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.SignatureTechnician.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SignatureTechnician.LocationFloat = New DevExpress.Utils.PointFloat(2.0!, 112.0!)
        Me.SignatureTechnician.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 6, 0, 100.0!)
        Me.SignatureTechnician.SizeF = New System.Drawing.SizeF(380.0!, 64.0!)
        Me.SignatureTechnician.StylePriority.UseBorders = False
        Me.SignatureTechnician.StylePriority.UseFont = False
        Me.SignatureTechnician.StylePriority.UseTextAlignment = False
        Me.SignatureTechnician.Text = "توقيع الفني"
        Me.SignatureTechnician.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.SignatureTechnician.Visible = False
        '
        'SignatureOfficial
        '
        Me.SignatureOfficial.Name = "SignatureOfficial"
        Me.SignatureOfficial.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.SignatureOfficial.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SignatureOfficial.LocationFloat = New DevExpress.Utils.PointFloat(405.0!, 112.0!)
        Me.SignatureOfficial.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 6, 0, 100.0!)
        Me.SignatureOfficial.SizeF = New System.Drawing.SizeF(380.0!, 64.0!)
        Me.SignatureOfficial.StylePriority.UseBorders = False
        Me.SignatureOfficial.StylePriority.UseFont = False
        Me.SignatureOfficial.StylePriority.UseTextAlignment = False
        Me.SignatureOfficial.Text = "توقيع المسؤول"
        Me.SignatureOfficial.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.SignatureOfficial.Visible = False
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.FooterLine, Me.TotalCaption, Me.TotalValue, Me.WordsCaption, Me.WordsValue, Me.EdgeLegend, Me.SignatureTechnician, Me.SignatureOfficial})
        '
        'LblVelratoBrand
        '
        Me.LblVelratoBrand.Name = "LblVelratoBrand"
        Me.LblVelratoBrand.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.LblVelratoBrand.LocationFloat = New DevExpress.Utils.PointFloat(2.541687!, 10.00029!)
        Me.LblVelratoBrand.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblVelratoBrand.SizeF = New System.Drawing.SizeF(413.3892!, 18.83338!)
        Me.LblVelratoBrand.StylePriority.UseFont = False
        Me.LblVelratoBrand.StylePriority.UseTextAlignment = False
        Me.LblVelratoBrand.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'PageNumberInfo
        '
        Me.PageNumberInfo.Name = "PageNumberInfo"
        Me.PageNumberInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.PageNumberInfo.LocationFloat = New DevExpress.Utils.PointFloat(415.9309!, 10.00002!)
        Me.PageNumberInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.PageNumberInfo.SizeF = New System.Drawing.SizeF(72.22659!, 18.83335!)
        Me.PageNumberInfo.StylePriority.UseFont = False
        Me.PageNumberInfo.TextFormatString = "{0} / {1}"
        '
        'UserCaption
        '
        Me.UserCaption.Name = "UserCaption"
        Me.UserCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.UserCaption.LocationFloat = New DevExpress.Utils.PointFloat(492.0493!, 10.0!)
        Me.UserCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.UserCaption.SizeF = New System.Drawing.SizeF(79.18625!, 18.83338!)
        Me.UserCaption.StylePriority.UseFont = False
        Me.UserCaption.Text = "اسم المستخدم :"
        '
        'UserValue
        '
        Me.UserValue.Name = "UserValue"
        Me.UserValue.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        Me.UserValue.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.UserValue.LocationFloat = New DevExpress.Utils.PointFloat(571.2355!, 10.00002!)
        Me.UserValue.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.UserValue.SizeF = New System.Drawing.SizeF(92.48508!, 18.83334!)
        Me.UserValue.StylePriority.UseFont = False
        Me.UserValue.StylePriority.UseTextAlignment = False
        Me.UserValue.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'PrintTime
        '
        Me.PrintTime.Name = "PrintTime"
        Me.PrintTime.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.PrintTime.LocationFloat = New DevExpress.Utils.PointFloat(663.7975!, 10.00034!)
        Me.PrintTime.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.PrintTime.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.PrintTime.SizeF = New System.Drawing.SizeF(113.2025!, 18.83335!)
        Me.PrintTime.StylePriority.UseFont = False
        Me.PrintTime.TextFormatString = "{0:HH:mm:ss dd-MM-yyyy}"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblVelratoBrand, Me.PageNumberInfo, Me.UserCaption, Me.UserValue, Me.PrintTime})
        '
        'FatoraTitel
        '
        Me.FatoraTitel.AllowNull = True
        Me.FatoraTitel.Name = "FatoraTitel"
        Me.FatoraTitel.Visible = False
        '
        'FatoraSubTitel
        '
        Me.FatoraSubTitel.AllowNull = True
        Me.FatoraSubTitel.Name = "FatoraSubTitel"
        Me.FatoraSubTitel.Visible = False
        '
        'Adress
        '
        Me.Adress.AllowNull = True
        Me.Adress.Name = "Adress"
        Me.Adress.Visible = False
        '
        'FatoraTitel_2
        '
        Me.FatoraTitel_2.AllowNull = True
        Me.FatoraTitel_2.Name = "FatoraTitel_2"
        Me.FatoraTitel_2.Visible = False
        '
        'FatoraSubTitel_2
        '
        Me.FatoraSubTitel_2.AllowNull = True
        Me.FatoraSubTitel_2.Name = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Visible = False
        '
        'Adress_2
        '
        Me.Adress_2.AllowNull = True
        Me.Adress_2.Name = "Adress_2"
        Me.Adress_2.Visible = False
        '
        'ReportTitle
        '
        Me.ReportTitle.Name = "ReportTitle"
        Me.ReportTitle.Visible = False
        Me.ReportTitle.Type = GetType(String)
        Me.ReportTitle.Value = ""
        '
        'InvoiceNumber
        '
        Me.InvoiceNumber.Name = "InvoiceNumber"
        Me.InvoiceNumber.Visible = False
        Me.InvoiceNumber.Type = GetType(String)
        Me.InvoiceNumber.Value = ""
        '
        'InvoiceDate
        '
        Me.InvoiceDate.Name = "InvoiceDate"
        Me.InvoiceDate.Visible = False
        Me.InvoiceDate.Type = GetType(String)
        Me.InvoiceDate.Value = ""
        '
        'CustomerName
        '
        Me.CustomerName.Name = "CustomerName"
        Me.CustomerName.Visible = False
        Me.CustomerName.Type = GetType(String)
        Me.CustomerName.Value = ""
        '
        'CurrencyName
        '
        Me.CurrencyName.Name = "CurrencyName"
        Me.CurrencyName.Visible = False
        Me.CurrencyName.Type = GetType(String)
        Me.CurrencyName.Value = ""
        '
        'TechnicianCaption
        '
        Me.TechnicianCaption.Name = "TechnicianCaption"
        Me.TechnicianCaption.Visible = False
        Me.TechnicianCaption.Type = GetType(String)
        Me.TechnicianCaption.Value = ""
        '
        'CharTotal
        '
        Me.CharTotal.Name = "CharTotal"
        Me.CharTotal.Visible = False
        Me.CharTotal.Type = GetType(String)
        Me.CharTotal.Value = ""
        '
        'UserName
        '
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        Me.UserName.Type = GetType(String)
        Me.UserName.Value = ""
        '
        'WagesTotal
        '
        Me.WagesTotal.Name = "WagesTotal"
        Me.WagesTotal.Visible = False
        Me.WagesTotal.Type = GetType(Decimal)
        Me.WagesTotal.Value = 0D
        '
        'RptMarbleWagesSheet
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.WagesReport, Me.StatisticsReport, Me.ReportHeader, Me.PageHeader, Me.PageFooter, Me.ReportFooter})
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FatoraTitel, Me.FatoraSubTitel, Me.Adress, Me.FatoraTitel_2, Me.FatoraSubTitel_2, Me.Adress_2, Me.ReportTitle, Me.InvoiceNumber, Me.InvoiceDate, Me.CustomerName, Me.CurrencyName, Me.TechnicianCaption, Me.CharTotal, Me.UserName, Me.WagesTotal})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.RequestParameters = False
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        CType(Me.WagesHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WagesTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatisticsHeaderTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatisticsTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents WagesReport As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents WagesDetail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents StatisticsReport As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents StatisticsHeader As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents StatisticsDetail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents XrControlStyle1 As DevExpress.XtraReports.UI.XRControlStyle

    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents LblCompany As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblCompany2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSubTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSubTitle2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAddress As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAddress2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblCustomer As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDate As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblCurrency As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblTechnician As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents HeaderLine As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents WagesHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents WagesHeaderRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents HdrNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrDescription As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrPiece As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrCategory As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrRate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrAmount As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WagesTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents WagesTableRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents CellNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellDescription As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellPiece As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellCategory As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellRate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellAmount As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents StatisticsTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents StatisticsHeaderTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents StatisticsHeaderRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents StatHdrCategory As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents StatHdrQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents StatHdrAmount As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents StatisticsTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents StatisticsTableRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents StatCategory As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents StatQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents StatAmount As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents FooterLine As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents TotalCaption As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TotalValue As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents WordsCaption As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents WordsValue As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents EdgeLegend As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SignatureTechnician As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SignatureOfficial As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblVelratoBrand As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageNumberInfo As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents UserCaption As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UserValue As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PrintTime As DevExpress.XtraReports.UI.XRPageInfo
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
    Friend WithEvents TechnicianCaption As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents CharTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents WagesTotal As DevExpress.XtraReports.Parameters.Parameter
End Class
