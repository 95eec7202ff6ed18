Imports DevExpress.XtraPrinting

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptMarbleWorkOrderSketch
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough>
    Private Sub InitializeComponent()
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.PieceRule = New DevExpress.XtraReports.UI.FormattingRule()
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
        Me.HeaderLine = New DevExpress.XtraReports.UI.XRLine()
        Me.SketchHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.SketchHeaderRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.HdrNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrDescription = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrDimensions = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrSketch = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrWorker = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HdrQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SketchTable = New DevExpress.XtraReports.UI.XRTable()
        Me.SketchTableRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CellNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellDescription = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellDimensions = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellSketch = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellWorker = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SketchPicture = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.EdgeLegend = New DevExpress.XtraReports.UI.XRLabel()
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
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.SketchHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SketchTable, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.ReportHeader.HeightF = 227.0!
        '
        'PageHeader
        '
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.HeightF = 44.0!
        '
        'Detail
        '
        Me.Detail.Name = "Detail"
        Me.Detail.HeightF = 20.0!
        Me.Detail.StylePriority.UseTextAlignment = False
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.HeightF = 34.0!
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
        Me.Logo.ImageAlignment = ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(4.374496!, 10.00002!)
        Me.Logo.SizeF = New System.Drawing.SizeF(1112.0!, 97.4584!)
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
        Me.LblCompany.SizeF = New System.Drawing.SizeF(1112.0!, 37.58334!)
        Me.LblCompany.StylePriority.UseFont = False
        Me.LblCompany.StylePriority.UseTextAlignment = False
        Me.LblCompany.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblCompany2
        '
        Me.LblCompany2.Name = "LblCompany2"
        Me.LblCompany2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2")})
        Me.LblCompany2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCompany2.LocationFloat = New DevExpress.Utils.PointFloat(4.207331!, 10.00002!)
        Me.LblCompany2.Multiline = True
        Me.LblCompany2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblCompany2.SizeF = New System.Drawing.SizeF(1112.0!, 37.58334!)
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
        Me.LblSubTitle.SizeF = New System.Drawing.SizeF(1112.0!, 23.74998!)
        Me.LblSubTitle.StylePriority.UseFont = False
        Me.LblSubTitle.StylePriority.UseTextAlignment = False
        Me.LblSubTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblSubTitle2
        '
        Me.LblSubTitle2.Name = "LblSubTitle2"
        Me.LblSubTitle2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2")})
        Me.LblSubTitle2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSubTitle2.LocationFloat = New DevExpress.Utils.PointFloat(4.291134!, 52.58334!)
        Me.LblSubTitle2.Multiline = True
        Me.LblSubTitle2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblSubTitle2.SizeF = New System.Drawing.SizeF(1112.0!, 23.74998!)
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
        Me.LblAddress.SizeF = New System.Drawing.SizeF(1112.0!, 27.12505!)
        Me.LblAddress.StylePriority.UseFont = False
        Me.LblAddress.StylePriority.UseTextAlignment = False
        Me.LblAddress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblAddress2
        '
        Me.LblAddress2.Name = "LblAddress2"
        Me.LblAddress2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2")})
        Me.LblAddress2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAddress2.LocationFloat = New DevExpress.Utils.PointFloat(4.374493!, 80.33333!)
        Me.LblAddress2.Multiline = True
        Me.LblAddress2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblAddress2.SizeF = New System.Drawing.SizeF(1112.0!, 27.12505!)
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
        Me.LblTitle.SizeF = New System.Drawing.SizeF(1112.0!, 50.00002!)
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
        Me.LblCustomer.SizeF = New System.Drawing.SizeF(800.0!, 31.25005!)
        Me.LblCustomer.StylePriority.UseFont = False
        Me.LblCustomer.StylePriority.UseTextAlignment = False
        Me.LblCustomer.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'LblDate
        '
        Me.LblDate.Name = "LblDate"
        Me.LblDate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?InvoiceDate")})
        Me.LblDate.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDate.LocationFloat = New DevExpress.Utils.PointFloat(810.0!, 189.2918!)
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
        Me.LblCurrency.LocationFloat = New DevExpress.Utils.PointFloat(996.0!, 189.2918!)
        Me.LblCurrency.Multiline = True
        Me.LblCurrency.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblCurrency.SizeF = New System.Drawing.SizeF(125.0!, 31.25005!)
        Me.LblCurrency.StylePriority.UseFont = False
        Me.LblCurrency.StylePriority.UseTextAlignment = False
        Me.LblCurrency.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.Logo, Me.LblCompany, Me.LblCompany2, Me.LblSubTitle, Me.LblSubTitle2, Me.LblAddress, Me.LblAddress2, Me.LblTitle, Me.LblCustomer, Me.LblDate, Me.LblCurrency})
        '
        'HeaderLine
        '
        Me.HeaderLine.Name = "HeaderLine"
        Me.HeaderLine.LocationFloat = New DevExpress.Utils.PointFloat(9.916603!, 2.0!)
        Me.HeaderLine.SizeF = New System.Drawing.SizeF(1100.0!, 8.000002!)
        '
        'SketchHeader
        '
        Me.SketchHeader.Name = "SketchHeader"
        Me.SketchHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SketchHeader.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.0!)
        Me.SketchHeader.SizeF = New System.Drawing.SizeF(1121.0!, 32.0!)
        Me.SketchHeader.StylePriority.UseFont = False
        Me.SketchHeader.StylePriority.UseTextAlignment = False
        Me.SketchHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.SketchHeader.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.SketchHeaderRow})
        '
        'SketchHeaderRow
        '
        Me.SketchHeaderRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.SketchHeaderRow.Name = "SketchHeaderRow"
        Me.SketchHeaderRow.StylePriority.UseBackColor = False
        Me.SketchHeaderRow.Weight = 1.0R
        Me.SketchHeaderRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.HdrNo, Me.HdrDescription, Me.HdrDimensions, Me.HdrSketch, Me.HdrEdges, Me.HdrWorker, Me.HdrQuantity})
        '
        'HdrNo
        '
        Me.HdrNo.Name = "HdrNo"
        Me.HdrNo.Text = "ت.م"
        Me.HdrNo.Weight = 36.0R
        '
        'HdrDescription
        '
        Me.HdrDescription.Name = "HdrDescription"
        Me.HdrDescription.Text = "البيان"
        Me.HdrDescription.Weight = 250.0R
        '
        'HdrDimensions
        '
        Me.HdrDimensions.Name = "HdrDimensions"
        Me.HdrDimensions.Text = "المقاس سم × العدد"
        Me.HdrDimensions.Weight = 140.0R
        '
        'HdrSketch
        '
        Me.HdrSketch.Name = "HdrSketch"
        Me.HdrSketch.Text = "الرسم"
        Me.HdrSketch.Weight = 280.0R
        '
        'HdrEdges
        '
        Me.HdrEdges.Name = "HdrEdges"
        Me.HdrEdges.Text = "الحواف"
        Me.HdrEdges.Weight = 110.0R
        '
        'HdrWorker
        '
        Me.HdrWorker.Name = "HdrWorker"
        Me.HdrWorker.Text = "الفني"
        Me.HdrWorker.Weight = 120.0R
        '
        'HdrQuantity
        '
        Me.HdrQuantity.Name = "HdrQuantity"
        Me.HdrQuantity.Text = "الكمية"
        Me.HdrQuantity.Weight = 100.0R
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.HeaderLine, Me.SketchHeader})
        '
        'SketchTable
        '
        Me.SketchTable.Name = "SketchTable"
        Me.SketchTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.SketchTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.SketchTable.SizeF = New System.Drawing.SizeF(1121.0!, 20.0!)
        Me.SketchTable.OddStyleName = "XrControlStyle1"
        Me.SketchTable.StylePriority.UseFont = False
        Me.SketchTable.StylePriority.UseTextAlignment = False
        Me.SketchTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.SketchTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.SketchTableRow})
        '
        'PieceRule
        '
        Me.PieceRule.Name = "PieceRule"
        Me.PieceRule.Condition = "[IsPieceRow] = True"
        Me.PieceRule.Formatting.BackColor = System.Drawing.Color.Gainsboro
        Me.PieceRule.Formatting.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.FormattingRuleSheet.Add(Me.PieceRule)
        '
        'SketchTableRow
        '
        Me.SketchTableRow.FormattingRules.Add(Me.PieceRule)
        Me.SketchTableRow.Name = "SketchTableRow"
        Me.SketchTableRow.Weight = 1.0R
        Me.SketchTableRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellNo, Me.CellDescription, Me.CellDimensions, Me.CellSketch, Me.CellEdges, Me.CellWorker, Me.CellQuantity})
        '
        'CellNo
        '
        Me.CellNo.Name = "CellNo"
        Me.CellNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumRecordNumber()")})
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.CellNo.Summary = XrSummary1
        Me.CellNo.Weight = 36.0R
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
        Me.CellDescription.FormattingRules.Add(Me.PieceRule)
        Me.CellDescription.Weight = 250.0R
        '
        'CellDimensions
        '
        Me.CellDimensions.Name = "CellDimensions"
        Me.CellDimensions.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Dimensions]")})
        Me.CellDimensions.Multiline = True
        Me.CellDimensions.WordWrap = False
        Me.CellDimensions.CanGrow = True
        Me.CellDimensions.Weight = 140.0R
        '
        'CellSketch
        '
        Me.CellSketch.Name = "CellSketch"
        Me.CellSketch.Weight = 280.0R
        Me.CellSketch.Controls.Add(Me.SketchPicture)
        '
        'CellEdges
        '
        Me.CellEdges.Name = "CellEdges"
        Me.CellEdges.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EdgesWorker]")})
        Me.CellEdges.Multiline = True
        Me.CellEdges.WordWrap = False
        Me.CellEdges.CanGrow = True
        Me.CellEdges.Weight = 110.0R
        '
        'CellWorker
        '
        Me.CellWorker.Name = "CellWorker"
        Me.CellWorker.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WorkerName]")})
        Me.CellWorker.Multiline = True
        Me.CellWorker.CanGrow = True
        Me.CellWorker.Weight = 120.0R
        '
        'CellQuantity
        '
        Me.CellQuantity.Name = "CellQuantity"
        Me.CellQuantity.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[QuantityUnit]")})
        Me.CellQuantity.Multiline = True
        Me.CellQuantity.WordWrap = False
        Me.CellQuantity.CanGrow = True
        Me.CellQuantity.Weight = 100.0R
        '
        'SketchPicture
        '
        Me.SketchPicture.Name = "SketchPicture"
        Me.SketchPicture.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[Sketch]")})
        Me.SketchPicture.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.SketchPicture.LocationFloat = New DevExpress.Utils.PointFloat(3.5!, 2.0!)
        Me.SketchPicture.SizeF = New System.Drawing.SizeF(296.0!, 56.0!)
        Me.SketchPicture.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.Detail.Controls.Add(Me.SketchTable)
        '
        'EdgeLegend
        '
        Me.EdgeLegend.Name = "EdgeLegend"
        Me.EdgeLegend.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.EdgeLegend.LocationFloat = New DevExpress.Utils.PointFloat(4.124207!, 6.0!)
        Me.EdgeLegend.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.EdgeLegend.SizeF = New System.Drawing.SizeF(400.0!, 20.0!)
        Me.EdgeLegend.StylePriority.UseFont = False
        Me.EdgeLegend.StylePriority.UseTextAlignment = False
        Me.EdgeLegend.Text = "ط = طول، ع = عرض"
        Me.EdgeLegend.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.EdgeLegend.Visible = False
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.EdgeLegend})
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
        Me.PageNumberInfo.LocationFloat = New DevExpress.Utils.PointFloat(520.0!, 10.00002!)
        Me.PageNumberInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.PageNumberInfo.SizeF = New System.Drawing.SizeF(72.22659!, 18.83335!)
        Me.PageNumberInfo.StylePriority.UseFont = False
        Me.PageNumberInfo.TextFormatString = "{0} / {1}"
        '
        'UserCaption
        '
        Me.UserCaption.Name = "UserCaption"
        Me.UserCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.UserCaption.LocationFloat = New DevExpress.Utils.PointFloat(700.0!, 10.0!)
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
        Me.UserValue.LocationFloat = New DevExpress.Utils.PointFloat(780.0!, 10.00002!)
        Me.UserValue.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.UserValue.SizeF = New System.Drawing.SizeF(120.0!, 18.83334!)
        Me.UserValue.StylePriority.UseFont = False
        Me.UserValue.StylePriority.UseTextAlignment = False
        Me.UserValue.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'PrintTime
        '
        Me.PrintTime.Name = "PrintTime"
        Me.PrintTime.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.PrintTime.LocationFloat = New DevExpress.Utils.PointFloat(910.0!, 10.00034!)
        Me.PrintTime.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.PrintTime.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.PrintTime.SizeF = New System.Drawing.SizeF(113.2025!, 18.83335!)
        Me.PrintTime.StylePriority.UseFont = False
        Me.PrintTime.TextFormatString = "{0:HH:mm:ss dd-MM-yyyy}"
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
        'UserName
        '
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        Me.UserName.Type = GetType(String)
        Me.UserName.Value = String.Empty
        '
        'RptMarbleWorkOrderSketch
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageHeader, Me.PageFooter, Me.ReportFooter})
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 827
        Me.PageWidth = 1169
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FatoraTitel, Me.FatoraSubTitel, Me.Adress, Me.FatoraTitel_2, Me.FatoraSubTitel_2, Me.Adress_2, Me.ReportTitle, Me.InvoiceNumber, Me.InvoiceDate, Me.CustomerName, Me.CurrencyName, Me.UserName})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.RequestParameters = False
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        CType(Me.SketchHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SketchTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents PieceRule As DevExpress.XtraReports.UI.FormattingRule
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
    Friend WithEvents HeaderLine As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents SketchHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents SketchHeaderRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents HdrNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrDescription As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrDimensions As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrSketch As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrWorker As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HdrQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SketchTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents SketchTableRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents CellNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellDescription As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellDimensions As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellSketch As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellWorker As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SketchPicture As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents EdgeLegend As DevExpress.XtraReports.UI.XRLabel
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
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
End Class
