Partial Class RptManufacturingInvoice
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the report designer
    'It can be modified using the report designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrCompanyTitel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCompanyTitel_2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCompanySubTitel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCompanySubTitel_2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCompanyAdress = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCompanyAdress_2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrHeaderLine = New DevExpress.XtraReports.UI.XRLine()
        Me.XrDocumentTitel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrDocumentNumbers = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrDocumentDate = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrDocumentStore = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrDocumentCurrency = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrDocumentNote = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrProductsCaption = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrProductsHead = New DevExpress.XtraReports.UI.XRTable()
        Me.XrProductsHeadRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrPH_RowNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_ItemID = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_ItemName = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_Unit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_Quantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_Store = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_Materials = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_Expenses = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_UnitCost = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPH_Total = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportHeaderProducts = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrProducts = New DevExpress.XtraReports.UI.XRTable()
        Me.XrProductsRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrP_RowNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_ItemID = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_ItemName = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_Unit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_Quantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_Store = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_Materials = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_Expenses = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_UnitCost = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrP_Total = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailProducts = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrProductsFoot = New DevExpress.XtraReports.UI.XRTable()
        Me.XrProductsFootRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrPF_Caption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPF_Materials = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPF_Expenses = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPF_UnitCost = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPF_Total = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportFooterProducts = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.DetailReportProducts = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.XrExpensesCaption = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrExpensesHead = New DevExpress.XtraReports.UI.XRTable()
        Me.XrExpensesHeadRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrEH_RowNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrEH_Account = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrEH_Note = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrEH_Amount = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportHeaderExpenses = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrExpenses = New DevExpress.XtraReports.UI.XRTable()
        Me.XrExpensesRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrE_RowNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrE_Account = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrE_Note = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrE_Amount = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailExpenses = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrExpensesFoot = New DevExpress.XtraReports.UI.XRTable()
        Me.XrExpensesFootRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrEF_Caption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrEF_Amount = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportFooterExpenses = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.DetailReportExpenses = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.XrRawCaption = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrRawHead = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRawHeadRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrRH_RowNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrRH_ItemID = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrRH_ItemName = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrRH_Unit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrRH_Quantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrRH_Price = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrRH_Total = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportHeaderRaw = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrRaw = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRawRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrR_RowNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrR_ItemID = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrR_ItemName = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrR_Unit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrR_Quantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrR_Price = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrR_Total = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailRaw = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrRawFoot = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRawFootRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrRF_Caption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrRF_Total = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportFooterRaw = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.DetailReportRaw = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.XrSummary = New DevExpress.XtraReports.UI.XRTable()
        Me.XrSummaryRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrS_MaterialsCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrS_Materials = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrS_ExpensesCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrS_Expenses = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrS_TotalCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrS_Total = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCharTotal = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrSignCaptions = New DevExpress.XtraReports.UI.XRTable()
        Me.XrSignCaptionsRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSign_Prepared = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSign_Store = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSign_Receiver = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignLines = New DevExpress.XtraReports.UI.XRTable()
        Me.XrSignLinesRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSignLine_Prepared = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignLine_Store = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignLine_Receiver = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrBottomNote = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrPageNumbers = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ManufacturingOddRow = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Note = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.CharTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ProductsCaptionNote = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ProductsMaterialsTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ProductsExpensesTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ProductsGrandTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ExpensesTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.RawNet = New DevExpress.XtraReports.Parameters.Parameter()
        Me.RawDiscountNote = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.XrProductsHead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrProducts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrProductsFoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrExpensesHead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrExpensesFoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrRawHead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrRaw, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrRawFoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrSignCaptions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrSignLines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Logo
        '
        Me.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.0!)
        Me.Logo.Name = "Logo"
        Me.Logo.SizeF = New System.Drawing.SizeF(787.0!, 97.5!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrCompanyTitel
        '
        Me.XrCompanyTitel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.XrCompanyTitel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCompanyTitel.LocationFloat = New DevExpress.Utils.PointFloat(4.0!, 10.0!)
        Me.XrCompanyTitel.Multiline = True
        Me.XrCompanyTitel.Name = "XrCompanyTitel"
        Me.XrCompanyTitel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCompanyTitel.SizeF = New System.Drawing.SizeF(762.0!, 37.6!)
        Me.XrCompanyTitel.StylePriority.UseFont = False
        Me.XrCompanyTitel.StylePriority.UseTextAlignment = False
        Me.XrCompanyTitel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrCompanyTitel_2
        '
        Me.XrCompanyTitel_2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2")})
        Me.XrCompanyTitel_2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCompanyTitel_2.LocationFloat = New DevExpress.Utils.PointFloat(30.0!, 10.0!)
        Me.XrCompanyTitel_2.Multiline = True
        Me.XrCompanyTitel_2.Name = "XrCompanyTitel_2"
        Me.XrCompanyTitel_2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCompanyTitel_2.SizeF = New System.Drawing.SizeF(756.0!, 37.6!)
        Me.XrCompanyTitel_2.StylePriority.UseFont = False
        Me.XrCompanyTitel_2.StylePriority.UseTextAlignment = False
        Me.XrCompanyTitel_2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrCompanySubTitel
        '
        Me.XrCompanySubTitel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel")})
        Me.XrCompanySubTitel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCompanySubTitel.LocationFloat = New DevExpress.Utils.PointFloat(4.0!, 52.6!)
        Me.XrCompanySubTitel.Multiline = True
        Me.XrCompanySubTitel.Name = "XrCompanySubTitel"
        Me.XrCompanySubTitel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCompanySubTitel.SizeF = New System.Drawing.SizeF(762.0!, 23.75!)
        Me.XrCompanySubTitel.StylePriority.UseFont = False
        Me.XrCompanySubTitel.StylePriority.UseTextAlignment = False
        Me.XrCompanySubTitel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrCompanySubTitel_2
        '
        Me.XrCompanySubTitel_2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2")})
        Me.XrCompanySubTitel_2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCompanySubTitel_2.LocationFloat = New DevExpress.Utils.PointFloat(30.0!, 52.6!)
        Me.XrCompanySubTitel_2.Multiline = True
        Me.XrCompanySubTitel_2.Name = "XrCompanySubTitel_2"
        Me.XrCompanySubTitel_2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCompanySubTitel_2.SizeF = New System.Drawing.SizeF(756.0!, 23.75!)
        Me.XrCompanySubTitel_2.StylePriority.UseFont = False
        Me.XrCompanySubTitel_2.StylePriority.UseTextAlignment = False
        Me.XrCompanySubTitel_2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrCompanyAdress
        '
        Me.XrCompanyAdress.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress")})
        Me.XrCompanyAdress.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCompanyAdress.LocationFloat = New DevExpress.Utils.PointFloat(4.0!, 80.3!)
        Me.XrCompanyAdress.Multiline = True
        Me.XrCompanyAdress.Name = "XrCompanyAdress"
        Me.XrCompanyAdress.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCompanyAdress.SizeF = New System.Drawing.SizeF(762.0!, 27.0!)
        Me.XrCompanyAdress.StylePriority.UseFont = False
        Me.XrCompanyAdress.StylePriority.UseTextAlignment = False
        Me.XrCompanyAdress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrCompanyAdress_2
        '
        Me.XrCompanyAdress_2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2")})
        Me.XrCompanyAdress_2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCompanyAdress_2.LocationFloat = New DevExpress.Utils.PointFloat(30.0!, 80.3!)
        Me.XrCompanyAdress_2.Multiline = True
        Me.XrCompanyAdress_2.Name = "XrCompanyAdress_2"
        Me.XrCompanyAdress_2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCompanyAdress_2.SizeF = New System.Drawing.SizeF(756.0!, 27.0!)
        Me.XrCompanyAdress_2.StylePriority.UseFont = False
        Me.XrCompanyAdress_2.StylePriority.UseTextAlignment = False
        Me.XrCompanyAdress_2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrHeaderLine
        '
        Me.XrHeaderLine.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrHeaderLine.LineWidth = 2.0!
        Me.XrHeaderLine.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 112.0!)
        Me.XrHeaderLine.Name = "XrHeaderLine"
        Me.XrHeaderLine.SizeF = New System.Drawing.SizeF(787.0!, 6.0!)
        Me.XrHeaderLine.StylePriority.UseForeColor = False
        '
        'XrDocumentTitel
        '
        Me.XrDocumentTitel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitel + ' رقـم: ' + [DocumentNo]")})
        Me.XrDocumentTitel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrDocumentTitel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 122.0!)
        Me.XrDocumentTitel.Multiline = True
        Me.XrDocumentTitel.Name = "XrDocumentTitel"
        Me.XrDocumentTitel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrDocumentTitel.SizeF = New System.Drawing.SizeF(520.0!, 40.0!)
        Me.XrDocumentTitel.StylePriority.UseFont = False
        Me.XrDocumentTitel.StylePriority.UseTextAlignment = False
        Me.XrDocumentTitel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrDocumentTitel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrDocumentTitel.StylePriority.UseForeColor = False
        '
        'XrDocumentNumbers
        '
        Me.XrDocumentNumbers.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الرقم الآلي: ' + [FatoraID] + Iif([QaidID] > 0, '    رقم القيد: ' + [QaidID], '')")})
        Me.XrDocumentNumbers.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrDocumentNumbers.LocationFloat = New DevExpress.Utils.PointFloat(520.0!, 122.0!)
        Me.XrDocumentNumbers.Multiline = True
        Me.XrDocumentNumbers.Name = "XrDocumentNumbers"
        Me.XrDocumentNumbers.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrDocumentNumbers.SizeF = New System.Drawing.SizeF(267.0!, 40.0!)
        Me.XrDocumentNumbers.StylePriority.UseFont = False
        Me.XrDocumentNumbers.StylePriority.UseTextAlignment = False
        Me.XrDocumentNumbers.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrDocumentDate
        '
        Me.XrDocumentDate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'التاريخ: ' + FormatString('{0:dddd، dd/MM/yyyy}', [DocumentDate]) + '  ' + [SaveTime]")})
        Me.XrDocumentDate.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrDocumentDate.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 166.0!)
        Me.XrDocumentDate.Multiline = True
        Me.XrDocumentDate.Name = "XrDocumentDate"
        Me.XrDocumentDate.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrDocumentDate.SizeF = New System.Drawing.SizeF(270.0!, 26.0!)
        Me.XrDocumentDate.StylePriority.UseFont = False
        Me.XrDocumentDate.StylePriority.UseTextAlignment = False
        Me.XrDocumentDate.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrDocumentStore
        '
        Me.XrDocumentStore.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'مخزن صرف الخامات: ' + [StoreName]")})
        Me.XrDocumentStore.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrDocumentStore.LocationFloat = New DevExpress.Utils.PointFloat(270.0!, 166.0!)
        Me.XrDocumentStore.Multiline = True
        Me.XrDocumentStore.Name = "XrDocumentStore"
        Me.XrDocumentStore.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrDocumentStore.SizeF = New System.Drawing.SizeF(300.0!, 26.0!)
        Me.XrDocumentStore.StylePriority.UseFont = False
        Me.XrDocumentStore.StylePriority.UseTextAlignment = False
        Me.XrDocumentStore.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrDocumentCurrency
        '
        Me.XrDocumentCurrency.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'العملة: ' + [CurrName]")})
        Me.XrDocumentCurrency.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrDocumentCurrency.LocationFloat = New DevExpress.Utils.PointFloat(570.0!, 166.0!)
        Me.XrDocumentCurrency.Multiline = True
        Me.XrDocumentCurrency.Name = "XrDocumentCurrency"
        Me.XrDocumentCurrency.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrDocumentCurrency.SizeF = New System.Drawing.SizeF(217.0!, 26.0!)
        Me.XrDocumentCurrency.StylePriority.UseFont = False
        Me.XrDocumentCurrency.StylePriority.UseTextAlignment = False
        Me.XrDocumentCurrency.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrDocumentNote
        '
        Me.XrDocumentNote.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif(IsNullOrEmpty([FatoraNote]), '', 'ملاحظات: ' + [FatoraNote])")})
        Me.XrDocumentNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrDocumentNote.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 194.0!)
        Me.XrDocumentNote.Multiline = True
        Me.XrDocumentNote.Name = "XrDocumentNote"
        Me.XrDocumentNote.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrDocumentNote.SizeF = New System.Drawing.SizeF(787.0!, 24.0!)
        Me.XrDocumentNote.StylePriority.UseFont = False
        Me.XrDocumentNote.StylePriority.UseTextAlignment = False
        Me.XrDocumentNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrDocumentNote.CanShrink = True
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.Logo, Me.XrCompanyTitel, Me.XrCompanyTitel_2, Me.XrCompanySubTitel, Me.XrCompanySubTitel_2, Me.XrCompanyAdress, Me.XrCompanyAdress_2, Me.XrHeaderLine, Me.XrDocumentTitel, Me.XrDocumentNumbers, Me.XrDocumentDate, Me.XrDocumentStore, Me.XrDocumentCurrency, Me.XrDocumentNote})
        Me.ReportHeader.HeightF = 222.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'Detail
        '
        Me.Detail.HeightF = 0.0!
        Me.Detail.Name = "Detail"
        '
        'XrProductsCaption
        '
        Me.XrProductsCaption.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'منتجات التصنيع' + ?ProductsCaptionNote")})
        Me.XrProductsCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrProductsCaption.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 8.0!)
        Me.XrProductsCaption.Multiline = True
        Me.XrProductsCaption.Name = "XrProductsCaption"
        Me.XrProductsCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrProductsCaption.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.XrProductsCaption.StylePriority.UseFont = False
        Me.XrProductsCaption.StylePriority.UseTextAlignment = False
        Me.XrProductsCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrProductsCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrProductsCaption.StylePriority.UseForeColor = False
        '
        'XrProductsHead
        '
        Me.XrProductsHead.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrProductsHead.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrProductsHead.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrProductsHead.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 36.0!)
        Me.XrProductsHead.Name = "XrProductsHead"
        Me.XrProductsHead.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrProductsHead.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrProductsHeadRow})
        Me.XrProductsHead.SizeF = New System.Drawing.SizeF(787.0!, 28.0!)
        Me.XrProductsHead.StylePriority.UseBorderColor = False
        Me.XrProductsHead.StylePriority.UseBorders = False
        Me.XrProductsHead.StylePriority.UseFont = False
        Me.XrProductsHead.StylePriority.UseTextAlignment = False
        Me.XrProductsHead.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrProductsHead.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrProductsHead.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrProductsHead.StylePriority.UseBackColor = False
        Me.XrProductsHead.StylePriority.UseForeColor = False
        '
        'XrProductsHeadRow
        '
        Me.XrProductsHeadRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrPH_RowNo, Me.XrPH_ItemID, Me.XrPH_ItemName, Me.XrPH_Unit, Me.XrPH_Quantity, Me.XrPH_Store, Me.XrPH_Materials, Me.XrPH_Expenses, Me.XrPH_UnitCost, Me.XrPH_Total})
        Me.XrProductsHeadRow.Name = "XrProductsHeadRow"
        Me.XrProductsHeadRow.Weight = 1.0R
        '
        'XrPH_RowNo
        '
        Me.XrPH_RowNo.Multiline = True
        Me.XrPH_RowNo.Name = "XrPH_RowNo"
        Me.XrPH_RowNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_RowNo.StylePriority.UsePadding = False
        Me.XrPH_RowNo.Text = "ت.م"
        Me.XrPH_RowNo.Weight = 0.043202033R
        '
        'XrPH_ItemID
        '
        Me.XrPH_ItemID.Multiline = True
        Me.XrPH_ItemID.Name = "XrPH_ItemID"
        Me.XrPH_ItemID.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_ItemID.StylePriority.UsePadding = False
        Me.XrPH_ItemID.Text = "رقم الصنف"
        Me.XrPH_ItemID.Weight = 0.0762388818R
        '
        'XrPH_ItemName
        '
        Me.XrPH_ItemName.Multiline = True
        Me.XrPH_ItemName.Name = "XrPH_ItemName"
        Me.XrPH_ItemName.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_ItemName.StylePriority.UsePadding = False
        Me.XrPH_ItemName.Text = "اسم المنتج"
        Me.XrPH_ItemName.Weight = 0.2388818297R
        '
        'XrPH_Unit
        '
        Me.XrPH_Unit.Multiline = True
        Me.XrPH_Unit.Name = "XrPH_Unit"
        Me.XrPH_Unit.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_Unit.StylePriority.UsePadding = False
        Me.XrPH_Unit.Text = "الوحدة"
        Me.XrPH_Unit.Weight = 0.0711562897R
        '
        'XrPH_Quantity
        '
        Me.XrPH_Quantity.Multiline = True
        Me.XrPH_Quantity.Name = "XrPH_Quantity"
        Me.XrPH_Quantity.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_Quantity.StylePriority.UsePadding = False
        Me.XrPH_Quantity.Text = "الكمية"
        Me.XrPH_Quantity.Weight = 0.0787801779R
        '
        'XrPH_Store
        '
        Me.XrPH_Store.Multiline = True
        Me.XrPH_Store.Name = "XrPH_Store"
        Me.XrPH_Store.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_Store.StylePriority.UsePadding = False
        Me.XrPH_Store.Text = "المخزن"
        Me.XrPH_Store.Weight = 0.124523507R
        '
        'XrPH_Materials
        '
        Me.XrPH_Materials.Multiline = True
        Me.XrPH_Materials.Name = "XrPH_Materials"
        Me.XrPH_Materials.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_Materials.StylePriority.UsePadding = False
        Me.XrPH_Materials.Text = "تكلفة الخامات"
        Me.XrPH_Materials.Weight = 0.0914866582R
        '
        'XrPH_Expenses
        '
        Me.XrPH_Expenses.Multiline = True
        Me.XrPH_Expenses.Name = "XrPH_Expenses"
        Me.XrPH_Expenses.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_Expenses.StylePriority.UsePadding = False
        Me.XrPH_Expenses.Text = "المصاريف"
        Me.XrPH_Expenses.Weight = 0.0889453621R
        '
        'XrPH_UnitCost
        '
        Me.XrPH_UnitCost.Multiline = True
        Me.XrPH_UnitCost.Name = "XrPH_UnitCost"
        Me.XrPH_UnitCost.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_UnitCost.StylePriority.UsePadding = False
        Me.XrPH_UnitCost.Text = "تكلفة الوحدة"
        Me.XrPH_UnitCost.Weight = 0.0914866582R
        '
        'XrPH_Total
        '
        Me.XrPH_Total.Multiline = True
        Me.XrPH_Total.Name = "XrPH_Total"
        Me.XrPH_Total.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPH_Total.StylePriority.UsePadding = False
        Me.XrPH_Total.Text = "الإجمالي"
        Me.XrPH_Total.Weight = 0.0952986023R
        '
        'ReportHeaderProducts
        '
        Me.ReportHeaderProducts.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrProductsCaption, Me.XrProductsHead})
        Me.ReportHeaderProducts.HeightF = 64.0!
        Me.ReportHeaderProducts.Name = "ReportHeaderProducts"
        '
        'XrProducts
        '
        Me.XrProducts.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrProducts.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrProducts.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.XrProducts.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrProducts.Name = "XrProducts"
        Me.XrProducts.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrProducts.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrProductsRow})
        Me.XrProducts.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.XrProducts.StylePriority.UseBorderColor = False
        Me.XrProducts.StylePriority.UseBorders = False
        Me.XrProducts.StylePriority.UseFont = False
        Me.XrProducts.StylePriority.UseTextAlignment = False
        Me.XrProducts.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrProducts.OddStyleName = "ManufacturingOddRow"
        '
        'XrProductsRow
        '
        Me.XrProductsRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrP_RowNo, Me.XrP_ItemID, Me.XrP_ItemName, Me.XrP_Unit, Me.XrP_Quantity, Me.XrP_Store, Me.XrP_Materials, Me.XrP_Expenses, Me.XrP_UnitCost, Me.XrP_Total})
        Me.XrProductsRow.Name = "XrProductsRow"
        Me.XrProductsRow.Weight = 1.0R
        '
        'XrP_RowNo
        '
        Me.XrP_RowNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[RowNo]")})
        Me.XrP_RowNo.Multiline = True
        Me.XrP_RowNo.Name = "XrP_RowNo"
        Me.XrP_RowNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_RowNo.StylePriority.UsePadding = False
        Me.XrP_RowNo.Weight = 0.043202033R
        '
        'XrP_ItemID
        '
        Me.XrP_ItemID.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemID]")})
        Me.XrP_ItemID.Multiline = True
        Me.XrP_ItemID.Name = "XrP_ItemID"
        Me.XrP_ItemID.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_ItemID.StylePriority.UsePadding = False
        Me.XrP_ItemID.Weight = 0.0762388818R
        '
        'XrP_ItemName
        '
        Me.XrP_ItemName.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        Me.XrP_ItemName.Multiline = True
        Me.XrP_ItemName.Name = "XrP_ItemName"
        Me.XrP_ItemName.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_ItemName.StylePriority.UsePadding = False
        Me.XrP_ItemName.StylePriority.UseTextAlignment = False
        Me.XrP_ItemName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrP_ItemName.Weight = 0.2388818297R
        '
        'XrP_Unit
        '
        Me.XrP_Unit.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitName]")})
        Me.XrP_Unit.Multiline = True
        Me.XrP_Unit.Name = "XrP_Unit"
        Me.XrP_Unit.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_Unit.StylePriority.UsePadding = False
        Me.XrP_Unit.Weight = 0.0711562897R
        '
        'XrP_Quantity
        '
        Me.XrP_Quantity.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Quantity]")})
        Me.XrP_Quantity.Multiline = True
        Me.XrP_Quantity.Name = "XrP_Quantity"
        Me.XrP_Quantity.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_Quantity.StylePriority.UsePadding = False
        Me.XrP_Quantity.TextFormatString = "{0:n3}"
        Me.XrP_Quantity.Weight = 0.0787801779R
        '
        'XrP_Store
        '
        Me.XrP_Store.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[StoreName]")})
        Me.XrP_Store.Multiline = True
        Me.XrP_Store.Name = "XrP_Store"
        Me.XrP_Store.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_Store.StylePriority.UsePadding = False
        Me.XrP_Store.Weight = 0.124523507R
        '
        'XrP_Materials
        '
        Me.XrP_Materials.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[MaterialCost]")})
        Me.XrP_Materials.Multiline = True
        Me.XrP_Materials.Name = "XrP_Materials"
        Me.XrP_Materials.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_Materials.StylePriority.UsePadding = False
        Me.XrP_Materials.TextFormatString = "{0:n3}"
        Me.XrP_Materials.Weight = 0.0914866582R
        '
        'XrP_Expenses
        '
        Me.XrP_Expenses.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ExpenseAllocated]")})
        Me.XrP_Expenses.Multiline = True
        Me.XrP_Expenses.Name = "XrP_Expenses"
        Me.XrP_Expenses.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_Expenses.StylePriority.UsePadding = False
        Me.XrP_Expenses.TextFormatString = "{0:n3}"
        Me.XrP_Expenses.Weight = 0.0889453621R
        '
        'XrP_UnitCost
        '
        Me.XrP_UnitCost.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitCost]")})
        Me.XrP_UnitCost.Multiline = True
        Me.XrP_UnitCost.Name = "XrP_UnitCost"
        Me.XrP_UnitCost.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_UnitCost.StylePriority.UsePadding = False
        Me.XrP_UnitCost.TextFormatString = "{0:n3}"
        Me.XrP_UnitCost.Weight = 0.0914866582R
        '
        'XrP_Total
        '
        Me.XrP_Total.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TotalCost]")})
        Me.XrP_Total.Multiline = True
        Me.XrP_Total.Name = "XrP_Total"
        Me.XrP_Total.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrP_Total.StylePriority.UsePadding = False
        Me.XrP_Total.TextFormatString = "{0:n3}"
        Me.XrP_Total.Weight = 0.0952986023R
        '
        'DetailProducts
        '
        Me.DetailProducts.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrProducts})
        Me.DetailProducts.HeightF = 26.0!
        Me.DetailProducts.Name = "DetailProducts"
        '
        'XrProductsFoot
        '
        Me.XrProductsFoot.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrProductsFoot.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrProductsFoot.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrProductsFoot.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrProductsFoot.Name = "XrProductsFoot"
        Me.XrProductsFoot.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrProductsFoot.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrProductsFootRow})
        Me.XrProductsFoot.SizeF = New System.Drawing.SizeF(787.0!, 28.0!)
        Me.XrProductsFoot.StylePriority.UseBorderColor = False
        Me.XrProductsFoot.StylePriority.UseBorders = False
        Me.XrProductsFoot.StylePriority.UseFont = False
        Me.XrProductsFoot.StylePriority.UseTextAlignment = False
        Me.XrProductsFoot.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrProductsFoot.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrProductsFoot.StylePriority.UseBackColor = False
        '
        'XrProductsFootRow
        '
        Me.XrProductsFootRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrPF_Caption, Me.XrPF_Materials, Me.XrPF_Expenses, Me.XrPF_UnitCost, Me.XrPF_Total})
        Me.XrProductsFootRow.Name = "XrProductsFootRow"
        Me.XrProductsFootRow.Weight = 1.0R
        '
        'XrPF_Caption
        '
        Me.XrPF_Caption.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الإجمالي' + ?ProductsCaptionNote")})
        Me.XrPF_Caption.Multiline = True
        Me.XrPF_Caption.Name = "XrPF_Caption"
        Me.XrPF_Caption.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPF_Caption.StylePriority.UsePadding = False
        Me.XrPF_Caption.Weight = 0.6327827192R
        '
        'XrPF_Materials
        '
        Me.XrPF_Materials.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ProductsMaterialsTotal")})
        Me.XrPF_Materials.Multiline = True
        Me.XrPF_Materials.Name = "XrPF_Materials"
        Me.XrPF_Materials.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPF_Materials.StylePriority.UsePadding = False
        Me.XrPF_Materials.Weight = 0.0914866582R
        '
        'XrPF_Expenses
        '
        Me.XrPF_Expenses.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ProductsExpensesTotal")})
        Me.XrPF_Expenses.Multiline = True
        Me.XrPF_Expenses.Name = "XrPF_Expenses"
        Me.XrPF_Expenses.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPF_Expenses.StylePriority.UsePadding = False
        Me.XrPF_Expenses.Weight = 0.0889453621R
        '
        'XrPF_UnitCost
        '
        Me.XrPF_UnitCost.Multiline = True
        Me.XrPF_UnitCost.Name = "XrPF_UnitCost"
        Me.XrPF_UnitCost.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPF_UnitCost.StylePriority.UsePadding = False
        Me.XrPF_UnitCost.Weight = 0.0914866582R
        '
        'XrPF_Total
        '
        Me.XrPF_Total.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ProductsGrandTotal")})
        Me.XrPF_Total.Multiline = True
        Me.XrPF_Total.Name = "XrPF_Total"
        Me.XrPF_Total.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrPF_Total.StylePriority.UsePadding = False
        Me.XrPF_Total.Weight = 0.0952986023R
        '
        'ReportFooterProducts
        '
        Me.ReportFooterProducts.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrProductsFoot})
        Me.ReportFooterProducts.HeightF = 34.0!
        Me.ReportFooterProducts.Name = "ReportFooterProducts"
        '
        'DetailReportProducts
        '
        Me.DetailReportProducts.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.DetailProducts, Me.ReportHeaderProducts, Me.ReportFooterProducts})
        Me.DetailReportProducts.Level = 0
        Me.DetailReportProducts.Name = "DetailReportProducts"
        '
        'XrExpensesCaption
        '
        Me.XrExpensesCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrExpensesCaption.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 8.0!)
        Me.XrExpensesCaption.Multiline = True
        Me.XrExpensesCaption.Name = "XrExpensesCaption"
        Me.XrExpensesCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrExpensesCaption.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.XrExpensesCaption.StylePriority.UseFont = False
        Me.XrExpensesCaption.StylePriority.UseTextAlignment = False
        Me.XrExpensesCaption.Text = "مصاريف التصنيع"
        Me.XrExpensesCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrExpensesCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrExpensesCaption.StylePriority.UseForeColor = False
        '
        'XrExpensesHead
        '
        Me.XrExpensesHead.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrExpensesHead.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrExpensesHead.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrExpensesHead.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 36.0!)
        Me.XrExpensesHead.Name = "XrExpensesHead"
        Me.XrExpensesHead.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrExpensesHead.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrExpensesHeadRow})
        Me.XrExpensesHead.SizeF = New System.Drawing.SizeF(787.0!, 28.0!)
        Me.XrExpensesHead.StylePriority.UseBorderColor = False
        Me.XrExpensesHead.StylePriority.UseBorders = False
        Me.XrExpensesHead.StylePriority.UseFont = False
        Me.XrExpensesHead.StylePriority.UseTextAlignment = False
        Me.XrExpensesHead.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrExpensesHead.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrExpensesHead.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrExpensesHead.StylePriority.UseBackColor = False
        Me.XrExpensesHead.StylePriority.UseForeColor = False
        '
        'XrExpensesHeadRow
        '
        Me.XrExpensesHeadRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrEH_RowNo, Me.XrEH_Account, Me.XrEH_Note, Me.XrEH_Amount})
        Me.XrExpensesHeadRow.Name = "XrExpensesHeadRow"
        Me.XrExpensesHeadRow.Weight = 1.0R
        '
        'XrEH_RowNo
        '
        Me.XrEH_RowNo.Multiline = True
        Me.XrEH_RowNo.Name = "XrEH_RowNo"
        Me.XrEH_RowNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrEH_RowNo.StylePriority.UsePadding = False
        Me.XrEH_RowNo.Text = "ت.م"
        Me.XrEH_RowNo.Weight = 0.043202033R
        '
        'XrEH_Account
        '
        Me.XrEH_Account.Multiline = True
        Me.XrEH_Account.Name = "XrEH_Account"
        Me.XrEH_Account.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrEH_Account.StylePriority.UsePadding = False
        Me.XrEH_Account.Text = "الحساب"
        Me.XrEH_Account.Weight = 0.3303684879R
        '
        'XrEH_Note
        '
        Me.XrEH_Note.Multiline = True
        Me.XrEH_Note.Name = "XrEH_Note"
        Me.XrEH_Note.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrEH_Note.StylePriority.UsePadding = False
        Me.XrEH_Note.Text = "البيان"
        Me.XrEH_Note.Weight = 0.4803049555R
        '
        'XrEH_Amount
        '
        Me.XrEH_Amount.Multiline = True
        Me.XrEH_Amount.Name = "XrEH_Amount"
        Me.XrEH_Amount.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrEH_Amount.StylePriority.UsePadding = False
        Me.XrEH_Amount.Text = "المبلغ"
        Me.XrEH_Amount.Weight = 0.1461245235R
        '
        'ReportHeaderExpenses
        '
        Me.ReportHeaderExpenses.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrExpensesCaption, Me.XrExpensesHead})
        Me.ReportHeaderExpenses.HeightF = 64.0!
        Me.ReportHeaderExpenses.Name = "ReportHeaderExpenses"
        '
        'XrExpenses
        '
        Me.XrExpenses.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrExpenses.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrExpenses.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.XrExpenses.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrExpenses.Name = "XrExpenses"
        Me.XrExpenses.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrExpenses.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrExpensesRow})
        Me.XrExpenses.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.XrExpenses.StylePriority.UseBorderColor = False
        Me.XrExpenses.StylePriority.UseBorders = False
        Me.XrExpenses.StylePriority.UseFont = False
        Me.XrExpenses.StylePriority.UseTextAlignment = False
        Me.XrExpenses.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrExpenses.OddStyleName = "ManufacturingOddRow"
        '
        'XrExpensesRow
        '
        Me.XrExpensesRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrE_RowNo, Me.XrE_Account, Me.XrE_Note, Me.XrE_Amount})
        Me.XrExpensesRow.Name = "XrExpensesRow"
        Me.XrExpensesRow.Weight = 1.0R
        '
        'XrE_RowNo
        '
        Me.XrE_RowNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[RowNo]")})
        Me.XrE_RowNo.Multiline = True
        Me.XrE_RowNo.Name = "XrE_RowNo"
        Me.XrE_RowNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrE_RowNo.StylePriority.UsePadding = False
        Me.XrE_RowNo.Weight = 0.043202033R
        '
        'XrE_Account
        '
        Me.XrE_Account.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AccountName]")})
        Me.XrE_Account.Multiline = True
        Me.XrE_Account.Name = "XrE_Account"
        Me.XrE_Account.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrE_Account.StylePriority.UsePadding = False
        Me.XrE_Account.StylePriority.UseTextAlignment = False
        Me.XrE_Account.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrE_Account.Weight = 0.3303684879R
        '
        'XrE_Note
        '
        Me.XrE_Note.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Note]")})
        Me.XrE_Note.Multiline = True
        Me.XrE_Note.Name = "XrE_Note"
        Me.XrE_Note.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrE_Note.StylePriority.UsePadding = False
        Me.XrE_Note.StylePriority.UseTextAlignment = False
        Me.XrE_Note.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrE_Note.Weight = 0.4803049555R
        '
        'XrE_Amount
        '
        Me.XrE_Amount.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Amount]")})
        Me.XrE_Amount.Multiline = True
        Me.XrE_Amount.Name = "XrE_Amount"
        Me.XrE_Amount.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrE_Amount.StylePriority.UsePadding = False
        Me.XrE_Amount.TextFormatString = "{0:n3}"
        Me.XrE_Amount.Weight = 0.1461245235R
        '
        'DetailExpenses
        '
        Me.DetailExpenses.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrExpenses})
        Me.DetailExpenses.HeightF = 26.0!
        Me.DetailExpenses.Name = "DetailExpenses"
        '
        'XrExpensesFoot
        '
        Me.XrExpensesFoot.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrExpensesFoot.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrExpensesFoot.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrExpensesFoot.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrExpensesFoot.Name = "XrExpensesFoot"
        Me.XrExpensesFoot.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrExpensesFoot.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrExpensesFootRow})
        Me.XrExpensesFoot.SizeF = New System.Drawing.SizeF(787.0!, 28.0!)
        Me.XrExpensesFoot.StylePriority.UseBorderColor = False
        Me.XrExpensesFoot.StylePriority.UseBorders = False
        Me.XrExpensesFoot.StylePriority.UseFont = False
        Me.XrExpensesFoot.StylePriority.UseTextAlignment = False
        Me.XrExpensesFoot.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrExpensesFoot.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrExpensesFoot.StylePriority.UseBackColor = False
        '
        'XrExpensesFootRow
        '
        Me.XrExpensesFootRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrEF_Caption, Me.XrEF_Amount})
        Me.XrExpensesFootRow.Name = "XrExpensesFootRow"
        Me.XrExpensesFootRow.Weight = 1.0R
        '
        'XrEF_Caption
        '
        Me.XrEF_Caption.Multiline = True
        Me.XrEF_Caption.Name = "XrEF_Caption"
        Me.XrEF_Caption.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrEF_Caption.StylePriority.UsePadding = False
        Me.XrEF_Caption.Text = "إجمالي المصاريف"
        Me.XrEF_Caption.Weight = 0.8538754765R
        '
        'XrEF_Amount
        '
        Me.XrEF_Amount.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ExpensesTotal")})
        Me.XrEF_Amount.Multiline = True
        Me.XrEF_Amount.Name = "XrEF_Amount"
        Me.XrEF_Amount.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrEF_Amount.StylePriority.UsePadding = False
        Me.XrEF_Amount.Weight = 0.1461245235R
        '
        'ReportFooterExpenses
        '
        Me.ReportFooterExpenses.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrExpensesFoot})
        Me.ReportFooterExpenses.HeightF = 34.0!
        Me.ReportFooterExpenses.Name = "ReportFooterExpenses"
        '
        'DetailReportExpenses
        '
        Me.DetailReportExpenses.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.DetailExpenses, Me.ReportHeaderExpenses, Me.ReportFooterExpenses})
        Me.DetailReportExpenses.Level = 1
        Me.DetailReportExpenses.Name = "DetailReportExpenses"
        '
        'XrRawCaption
        '
        Me.XrRawCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrRawCaption.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 8.0!)
        Me.XrRawCaption.Multiline = True
        Me.XrRawCaption.Name = "XrRawCaption"
        Me.XrRawCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrRawCaption.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.XrRawCaption.StylePriority.UseFont = False
        Me.XrRawCaption.StylePriority.UseTextAlignment = False
        Me.XrRawCaption.Text = "الخامات المصروفة"
        Me.XrRawCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrRawCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrRawCaption.StylePriority.UseForeColor = False
        '
        'XrRawHead
        '
        Me.XrRawHead.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrRawHead.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrRawHead.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrRawHead.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 36.0!)
        Me.XrRawHead.Name = "XrRawHead"
        Me.XrRawHead.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrRawHead.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRawHeadRow})
        Me.XrRawHead.SizeF = New System.Drawing.SizeF(787.0!, 28.0!)
        Me.XrRawHead.StylePriority.UseBorderColor = False
        Me.XrRawHead.StylePriority.UseBorders = False
        Me.XrRawHead.StylePriority.UseFont = False
        Me.XrRawHead.StylePriority.UseTextAlignment = False
        Me.XrRawHead.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRawHead.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrRawHead.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrRawHead.StylePriority.UseBackColor = False
        Me.XrRawHead.StylePriority.UseForeColor = False
        '
        'XrRawHeadRow
        '
        Me.XrRawHeadRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrRH_RowNo, Me.XrRH_ItemID, Me.XrRH_ItemName, Me.XrRH_Unit, Me.XrRH_Quantity, Me.XrRH_Price, Me.XrRH_Total})
        Me.XrRawHeadRow.Name = "XrRawHeadRow"
        Me.XrRawHeadRow.Weight = 1.0R
        '
        'XrRH_RowNo
        '
        Me.XrRH_RowNo.Multiline = True
        Me.XrRH_RowNo.Name = "XrRH_RowNo"
        Me.XrRH_RowNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRH_RowNo.StylePriority.UsePadding = False
        Me.XrRH_RowNo.Text = "ت.م"
        Me.XrRH_RowNo.Weight = 0.043202033R
        '
        'XrRH_ItemID
        '
        Me.XrRH_ItemID.Multiline = True
        Me.XrRH_ItemID.Name = "XrRH_ItemID"
        Me.XrRH_ItemID.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRH_ItemID.StylePriority.UsePadding = False
        Me.XrRH_ItemID.Text = "رقم الصنف"
        Me.XrRH_ItemID.Weight = 0.0889453621R
        '
        'XrRH_ItemName
        '
        Me.XrRH_ItemName.Multiline = True
        Me.XrRH_ItemName.Name = "XrRH_ItemName"
        Me.XrRH_ItemName.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRH_ItemName.StylePriority.UsePadding = False
        Me.XrRH_ItemName.Text = "اسم الصنف"
        Me.XrRH_ItemName.Weight = 0.4104193139R
        '
        'XrRH_Unit
        '
        Me.XrRH_Unit.Multiline = True
        Me.XrRH_Unit.Name = "XrRH_Unit"
        Me.XrRH_Unit.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRH_Unit.StylePriority.UsePadding = False
        Me.XrRH_Unit.Text = "الوحدة"
        Me.XrRH_Unit.Weight = 0.1016518424R
        '
        'XrRH_Quantity
        '
        Me.XrRH_Quantity.Multiline = True
        Me.XrRH_Quantity.Name = "XrRH_Quantity"
        Me.XrRH_Quantity.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRH_Quantity.StylePriority.UsePadding = False
        Me.XrRH_Quantity.Text = "الكمية"
        Me.XrRH_Quantity.Weight = 0.1143583227R
        '
        'XrRH_Price
        '
        Me.XrRH_Price.Multiline = True
        Me.XrRH_Price.Name = "XrRH_Price"
        Me.XrRH_Price.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRH_Price.StylePriority.UsePadding = False
        Me.XrRH_Price.Text = "السعر"
        Me.XrRH_Price.Weight = 0.1207115629R
        '
        'XrRH_Total
        '
        Me.XrRH_Total.Multiline = True
        Me.XrRH_Total.Name = "XrRH_Total"
        Me.XrRH_Total.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRH_Total.StylePriority.UsePadding = False
        Me.XrRH_Total.Text = "الإجمالي"
        Me.XrRH_Total.Weight = 0.1207115629R
        '
        'ReportHeaderRaw
        '
        Me.ReportHeaderRaw.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrRawCaption, Me.XrRawHead})
        Me.ReportHeaderRaw.HeightF = 64.0!
        Me.ReportHeaderRaw.Name = "ReportHeaderRaw"
        '
        'XrRaw
        '
        Me.XrRaw.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrRaw.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrRaw.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.XrRaw.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrRaw.Name = "XrRaw"
        Me.XrRaw.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrRaw.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRawRow})
        Me.XrRaw.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.XrRaw.StylePriority.UseBorderColor = False
        Me.XrRaw.StylePriority.UseBorders = False
        Me.XrRaw.StylePriority.UseFont = False
        Me.XrRaw.StylePriority.UseTextAlignment = False
        Me.XrRaw.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRaw.OddStyleName = "ManufacturingOddRow"
        '
        'XrRawRow
        '
        Me.XrRawRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrR_RowNo, Me.XrR_ItemID, Me.XrR_ItemName, Me.XrR_Unit, Me.XrR_Quantity, Me.XrR_Price, Me.XrR_Total})
        Me.XrRawRow.Name = "XrRawRow"
        Me.XrRawRow.Weight = 1.0R
        '
        'XrR_RowNo
        '
        Me.XrR_RowNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[RowNo]")})
        Me.XrR_RowNo.Multiline = True
        Me.XrR_RowNo.Name = "XrR_RowNo"
        Me.XrR_RowNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrR_RowNo.StylePriority.UsePadding = False
        Me.XrR_RowNo.Weight = 0.043202033R
        '
        'XrR_ItemID
        '
        Me.XrR_ItemID.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemID]")})
        Me.XrR_ItemID.Multiline = True
        Me.XrR_ItemID.Name = "XrR_ItemID"
        Me.XrR_ItemID.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrR_ItemID.StylePriority.UsePadding = False
        Me.XrR_ItemID.Weight = 0.0889453621R
        '
        'XrR_ItemName
        '
        Me.XrR_ItemName.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        Me.XrR_ItemName.Multiline = True
        Me.XrR_ItemName.Name = "XrR_ItemName"
        Me.XrR_ItemName.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrR_ItemName.StylePriority.UsePadding = False
        Me.XrR_ItemName.StylePriority.UseTextAlignment = False
        Me.XrR_ItemName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrR_ItemName.Weight = 0.4104193139R
        '
        'XrR_Unit
        '
        Me.XrR_Unit.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitName]")})
        Me.XrR_Unit.Multiline = True
        Me.XrR_Unit.Name = "XrR_Unit"
        Me.XrR_Unit.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrR_Unit.StylePriority.UsePadding = False
        Me.XrR_Unit.Weight = 0.1016518424R
        '
        'XrR_Quantity
        '
        Me.XrR_Quantity.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Quantity]")})
        Me.XrR_Quantity.Multiline = True
        Me.XrR_Quantity.Name = "XrR_Quantity"
        Me.XrR_Quantity.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrR_Quantity.StylePriority.UsePadding = False
        Me.XrR_Quantity.TextFormatString = "{0:n3}"
        Me.XrR_Quantity.Weight = 0.1143583227R
        '
        'XrR_Price
        '
        Me.XrR_Price.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitPrice]")})
        Me.XrR_Price.Multiline = True
        Me.XrR_Price.Name = "XrR_Price"
        Me.XrR_Price.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrR_Price.StylePriority.UsePadding = False
        Me.XrR_Price.TextFormatString = "{0:n3}"
        Me.XrR_Price.Weight = 0.1207115629R
        '
        'XrR_Total
        '
        Me.XrR_Total.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LineTotal]")})
        Me.XrR_Total.Multiline = True
        Me.XrR_Total.Name = "XrR_Total"
        Me.XrR_Total.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrR_Total.StylePriority.UsePadding = False
        Me.XrR_Total.TextFormatString = "{0:n3}"
        Me.XrR_Total.Weight = 0.1207115629R
        '
        'DetailRaw
        '
        Me.DetailRaw.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrRaw})
        Me.DetailRaw.HeightF = 26.0!
        Me.DetailRaw.Name = "DetailRaw"
        '
        'XrRawFoot
        '
        Me.XrRawFoot.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrRawFoot.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrRawFoot.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrRawFoot.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrRawFoot.Name = "XrRawFoot"
        Me.XrRawFoot.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrRawFoot.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRawFootRow})
        Me.XrRawFoot.SizeF = New System.Drawing.SizeF(787.0!, 28.0!)
        Me.XrRawFoot.StylePriority.UseBorderColor = False
        Me.XrRawFoot.StylePriority.UseBorders = False
        Me.XrRawFoot.StylePriority.UseFont = False
        Me.XrRawFoot.StylePriority.UseTextAlignment = False
        Me.XrRawFoot.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRawFoot.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrRawFoot.StylePriority.UseBackColor = False
        '
        'XrRawFootRow
        '
        Me.XrRawFootRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrRF_Caption, Me.XrRF_Total})
        Me.XrRawFootRow.Name = "XrRawFootRow"
        Me.XrRawFootRow.Weight = 1.0R
        '
        'XrRF_Caption
        '
        Me.XrRF_Caption.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'صافي الخامات' + ?RawDiscountNote")})
        Me.XrRF_Caption.Multiline = True
        Me.XrRF_Caption.Name = "XrRF_Caption"
        Me.XrRF_Caption.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRF_Caption.StylePriority.UsePadding = False
        Me.XrRF_Caption.Weight = 0.7585768742R
        '
        'XrRF_Total
        '
        Me.XrRF_Total.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?RawNet")})
        Me.XrRF_Total.Multiline = True
        Me.XrRF_Total.Name = "XrRF_Total"
        Me.XrRF_Total.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrRF_Total.StylePriority.UsePadding = False
        Me.XrRF_Total.Weight = 0.2414231258R
        '
        'ReportFooterRaw
        '
        Me.ReportFooterRaw.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrRawFoot})
        Me.ReportFooterRaw.HeightF = 34.0!
        Me.ReportFooterRaw.Name = "ReportFooterRaw"
        '
        'DetailReportRaw
        '
        Me.DetailReportRaw.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.DetailRaw, Me.ReportHeaderRaw, Me.ReportFooterRaw})
        Me.DetailReportRaw.Level = 2
        Me.DetailReportRaw.Name = "DetailReportRaw"
        '
        'XrSummary
        '
        Me.XrSummary.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrSummary.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrSummary.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSummary.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 14.0!)
        Me.XrSummary.Name = "XrSummary"
        Me.XrSummary.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrSummary.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrSummaryRow})
        Me.XrSummary.SizeF = New System.Drawing.SizeF(787.0!, 30.0!)
        Me.XrSummary.StylePriority.UseBorderColor = False
        Me.XrSummary.StylePriority.UseBorders = False
        Me.XrSummary.StylePriority.UseFont = False
        Me.XrSummary.StylePriority.UseTextAlignment = False
        Me.XrSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSummary.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSummary.StylePriority.UseBackColor = False
        '
        'XrSummaryRow
        '
        Me.XrSummaryRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrS_MaterialsCaption, Me.XrS_Materials, Me.XrS_ExpensesCaption, Me.XrS_Expenses, Me.XrS_TotalCaption, Me.XrS_Total})
        Me.XrSummaryRow.Name = "XrSummaryRow"
        Me.XrSummaryRow.Weight = 1.0R
        '
        'XrS_MaterialsCaption
        '
        Me.XrS_MaterialsCaption.Multiline = True
        Me.XrS_MaterialsCaption.Name = "XrS_MaterialsCaption"
        Me.XrS_MaterialsCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrS_MaterialsCaption.StylePriority.UsePadding = False
        Me.XrS_MaterialsCaption.Text = "تكلفة الخامات"
        Me.XrS_MaterialsCaption.Weight = 0.1778907243R
        '
        'XrS_Materials
        '
        Me.XrS_Materials.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ProductsMaterialsTotal")})
        Me.XrS_Materials.Multiline = True
        Me.XrS_Materials.Name = "XrS_Materials"
        Me.XrS_Materials.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrS_Materials.StylePriority.UsePadding = False
        Me.XrS_Materials.Weight = 0.1550190597R
        '
        'XrS_ExpensesCaption
        '
        Me.XrS_ExpensesCaption.Multiline = True
        Me.XrS_ExpensesCaption.Name = "XrS_ExpensesCaption"
        Me.XrS_ExpensesCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrS_ExpensesCaption.StylePriority.UsePadding = False
        Me.XrS_ExpensesCaption.Text = "المصاريف"
        Me.XrS_ExpensesCaption.Weight = 0.1397712834R
        '
        'XrS_Expenses
        '
        Me.XrS_Expenses.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ProductsExpensesTotal")})
        Me.XrS_Expenses.Multiline = True
        Me.XrS_Expenses.Name = "XrS_Expenses"
        Me.XrS_Expenses.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrS_Expenses.StylePriority.UsePadding = False
        Me.XrS_Expenses.Weight = 0.1524777637R
        '
        'XrS_TotalCaption
        '
        Me.XrS_TotalCaption.Multiline = True
        Me.XrS_TotalCaption.Name = "XrS_TotalCaption"
        Me.XrS_TotalCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrS_TotalCaption.StylePriority.UsePadding = False
        Me.XrS_TotalCaption.Text = "إجمالي تكلفة التصنيع"
        Me.XrS_TotalCaption.Weight = 0.209656925R
        '
        'XrS_Total
        '
        Me.XrS_Total.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ProductsGrandTotal")})
        Me.XrS_Total.Multiline = True
        Me.XrS_Total.Name = "XrS_Total"
        Me.XrS_Total.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrS_Total.StylePriority.UsePadding = False
        Me.XrS_Total.Weight = 0.165184244R
        '
        'XrCharTotal
        '
        Me.XrCharTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif(IsNullOrEmpty(?CharTotal), '', 'القيمة بالحروف: ' + ?CharTotal)")})
        Me.XrCharTotal.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCharTotal.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 50.0!)
        Me.XrCharTotal.Multiline = True
        Me.XrCharTotal.Name = "XrCharTotal"
        Me.XrCharTotal.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCharTotal.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.XrCharTotal.StylePriority.UseFont = False
        Me.XrCharTotal.StylePriority.UseTextAlignment = False
        Me.XrCharTotal.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrCharTotal.CanShrink = True
        '
        'XrSignCaptions
        '
        Me.XrSignCaptions.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrSignCaptions.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrSignCaptions.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaptions.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 92.0!)
        Me.XrSignCaptions.Name = "XrSignCaptions"
        Me.XrSignCaptions.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrSignCaptions.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrSignCaptionsRow})
        Me.XrSignCaptions.SizeF = New System.Drawing.SizeF(787.0!, 26.0!)
        Me.XrSignCaptions.StylePriority.UseBorderColor = False
        Me.XrSignCaptions.StylePriority.UseBorders = False
        Me.XrSignCaptions.StylePriority.UseFont = False
        Me.XrSignCaptions.StylePriority.UseTextAlignment = False
        Me.XrSignCaptions.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaptions.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSignCaptions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.XrSignCaptions.StylePriority.UseBackColor = False
        Me.XrSignCaptions.StylePriority.UseForeColor = False
        '
        'XrSignCaptionsRow
        '
        Me.XrSignCaptionsRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSign_Prepared, Me.XrSign_Store, Me.XrSign_Receiver})
        Me.XrSignCaptionsRow.Name = "XrSignCaptionsRow"
        Me.XrSignCaptionsRow.Weight = 1.0R
        '
        'XrSign_Prepared
        '
        Me.XrSign_Prepared.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'أعدّه: ' + ?UserName")})
        Me.XrSign_Prepared.Multiline = True
        Me.XrSign_Prepared.Name = "XrSign_Prepared"
        Me.XrSign_Prepared.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSign_Prepared.StylePriority.UsePadding = False
        Me.XrSign_Prepared.Weight = 0.332909784R
        '
        'XrSign_Store
        '
        Me.XrSign_Store.Multiline = True
        Me.XrSign_Store.Name = "XrSign_Store"
        Me.XrSign_Store.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSign_Store.StylePriority.UsePadding = False
        Me.XrSign_Store.Text = "أمين المخزن"
        Me.XrSign_Store.Weight = 0.332909784R
        '
        'XrSign_Receiver
        '
        Me.XrSign_Receiver.Multiline = True
        Me.XrSign_Receiver.Name = "XrSign_Receiver"
        Me.XrSign_Receiver.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSign_Receiver.StylePriority.UsePadding = False
        Me.XrSign_Receiver.Text = "المستلم"
        Me.XrSign_Receiver.Weight = 0.334180432R
        '
        'XrSignLines
        '
        Me.XrSignLines.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.XrSignLines.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrSignLines.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignLines.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 118.0!)
        Me.XrSignLines.Name = "XrSignLines"
        Me.XrSignLines.ProcessHiddenCellMode = DevExpress.XtraReports.UI.ProcessHiddenCellMode.StretchNextCell
        Me.XrSignLines.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrSignLinesRow})
        Me.XrSignLines.SizeF = New System.Drawing.SizeF(787.0!, 40.0!)
        Me.XrSignLines.StylePriority.UseBorderColor = False
        Me.XrSignLines.StylePriority.UseBorders = False
        Me.XrSignLines.StylePriority.UseFont = False
        Me.XrSignLines.StylePriority.UseTextAlignment = False
        Me.XrSignLines.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrSignLinesRow
        '
        Me.XrSignLinesRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSignLine_Prepared, Me.XrSignLine_Store, Me.XrSignLine_Receiver})
        Me.XrSignLinesRow.Name = "XrSignLinesRow"
        Me.XrSignLinesRow.Weight = 1.0R
        '
        'XrSignLine_Prepared
        '
        Me.XrSignLine_Prepared.Multiline = True
        Me.XrSignLine_Prepared.Name = "XrSignLine_Prepared"
        Me.XrSignLine_Prepared.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignLine_Prepared.StylePriority.UsePadding = False
        Me.XrSignLine_Prepared.Weight = 0.332909784R
        '
        'XrSignLine_Store
        '
        Me.XrSignLine_Store.Multiline = True
        Me.XrSignLine_Store.Name = "XrSignLine_Store"
        Me.XrSignLine_Store.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignLine_Store.StylePriority.UsePadding = False
        Me.XrSignLine_Store.Weight = 0.332909784R
        '
        'XrSignLine_Receiver
        '
        Me.XrSignLine_Receiver.Multiline = True
        Me.XrSignLine_Receiver.Name = "XrSignLine_Receiver"
        Me.XrSignLine_Receiver.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignLine_Receiver.StylePriority.UsePadding = False
        Me.XrSignLine_Receiver.Weight = 0.334180432R
        '
        'XrBottomNote
        '
        Me.XrBottomNote.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Note")})
        Me.XrBottomNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrBottomNote.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 166.0!)
        Me.XrBottomNote.Multiline = True
        Me.XrBottomNote.Name = "XrBottomNote"
        Me.XrBottomNote.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrBottomNote.SizeF = New System.Drawing.SizeF(787.0!, 24.0!)
        Me.XrBottomNote.StylePriority.UseFont = False
        Me.XrBottomNote.StylePriority.UseTextAlignment = False
        Me.XrBottomNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrBottomNote.CanShrink = True
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrSummary, Me.XrCharTotal, Me.XrSignCaptions, Me.XrSignLines, Me.XrBottomNote})
        Me.ReportFooter.HeightF = 196.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrPageNumbers
        '
        Me.XrPageNumbers.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrPageNumbers.LocationFloat = New DevExpress.Utils.PointFloat(293.5!, 4.0!)
        Me.XrPageNumbers.Name = "XrPageNumbers"
        Me.XrPageNumbers.SizeF = New System.Drawing.SizeF(200.0!, 22.0!)
        Me.XrPageNumbers.StylePriority.UseFont = False
        Me.XrPageNumbers.StylePriority.UseTextAlignment = False
        Me.XrPageNumbers.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrPageNumbers.TextFormatString = "صفحة {0} من {1}"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPageNumbers})
        Me.PageFooter.HeightF = 28.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 20.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 20.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'ManufacturingOddRow
        '
        Me.ManufacturingOddRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(249, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.ManufacturingOddRow.Name = "ManufacturingOddRow"
        Me.ManufacturingOddRow.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'FatoraTitel
        '
        Me.FatoraTitel.AllowNull = True
        Me.FatoraTitel.Description = "FatoraTitel"
        Me.FatoraTitel.Name = "FatoraTitel"
        Me.FatoraTitel.Visible = False
        '
        'FatoraSubTitel
        '
        Me.FatoraSubTitel.AllowNull = True
        Me.FatoraSubTitel.Description = "FatoraSubTitel"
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
        'Note
        '
        Me.Note.AllowNull = True
        Me.Note.Description = "Note"
        Me.Note.Name = "Note"
        Me.Note.Visible = False
        '
        'ReportTitel
        '
        Me.ReportTitel.AllowNull = True
        Me.ReportTitel.Description = "ReportTitel"
        Me.ReportTitel.Name = "ReportTitel"
        Me.ReportTitel.Visible = False
        '
        'UserName
        '
        Me.UserName.AllowNull = True
        Me.UserName.Description = "UserName"
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        '
        'CharTotal
        '
        Me.CharTotal.AllowNull = True
        Me.CharTotal.Description = "CharTotal"
        Me.CharTotal.Name = "CharTotal"
        Me.CharTotal.Visible = False
        '
        'ProductsCaptionNote
        '
        Me.ProductsCaptionNote.AllowNull = True
        Me.ProductsCaptionNote.Description = "ProductsCaptionNote"
        Me.ProductsCaptionNote.Name = "ProductsCaptionNote"
        Me.ProductsCaptionNote.Visible = False
        '
        'ProductsMaterialsTotal
        '
        Me.ProductsMaterialsTotal.AllowNull = True
        Me.ProductsMaterialsTotal.Description = "ProductsMaterialsTotal"
        Me.ProductsMaterialsTotal.Name = "ProductsMaterialsTotal"
        Me.ProductsMaterialsTotal.Visible = False
        '
        'ProductsExpensesTotal
        '
        Me.ProductsExpensesTotal.AllowNull = True
        Me.ProductsExpensesTotal.Description = "ProductsExpensesTotal"
        Me.ProductsExpensesTotal.Name = "ProductsExpensesTotal"
        Me.ProductsExpensesTotal.Visible = False
        '
        'ProductsGrandTotal
        '
        Me.ProductsGrandTotal.AllowNull = True
        Me.ProductsGrandTotal.Description = "ProductsGrandTotal"
        Me.ProductsGrandTotal.Name = "ProductsGrandTotal"
        Me.ProductsGrandTotal.Visible = False
        '
        'ExpensesTotal
        '
        Me.ExpensesTotal.AllowNull = True
        Me.ExpensesTotal.Description = "ExpensesTotal"
        Me.ExpensesTotal.Name = "ExpensesTotal"
        Me.ExpensesTotal.Visible = False
        '
        'RawNet
        '
        Me.RawNet.AllowNull = True
        Me.RawNet.Description = "RawNet"
        Me.RawNet.Name = "RawNet"
        Me.RawNet.Visible = False
        '
        'RawDiscountNote
        '
        Me.RawDiscountNote.AllowNull = True
        Me.RawDiscountNote.Description = "RawDiscountNote"
        Me.RawDiscountNote.Name = "RawDiscountNote"
        Me.RawDiscountNote.Visible = False
        '
        'RptManufacturingInvoice
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.Detail, Me.DetailReportProducts, Me.DetailReportExpenses, Me.DetailReportRaw, Me.ReportFooter, Me.PageFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FatoraTitel, Me.FatoraSubTitel, Me.Adress, Me.FatoraTitel_2, Me.FatoraSubTitel_2, Me.Adress_2, Me.Note, Me.ReportTitel, Me.UserName, Me.CharTotal, Me.ProductsCaptionNote, Me.ProductsMaterialsTotal, Me.ProductsExpensesTotal, Me.ProductsGrandTotal, Me.ExpensesTotal, Me.RawNet, Me.RawDiscountNote})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.ManufacturingOddRow})
        Me.Version = "24.2"
        CType(Me.XrProductsHead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrProducts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrProductsFoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrExpensesHead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrExpensesFoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrRawHead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrRaw, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrRawFoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrSignCaptions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrSignLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
