Partial Class RptShiftAllDetailsA4
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrFooter = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReportSummary = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderSummary = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleSummary = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailSummary = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableSummary = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowSummary = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellSummary0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSummary9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportFatora = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderFatora = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleFatora = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailFatora = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableFatora = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowFatora = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellFatora0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatora11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportReceiptIn = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderReceiptIn = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleReceiptIn = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReceiptIn = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableReceiptIn = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowReceiptIn = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellReceiptIn0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptIn1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptIn2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptIn3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptIn4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptIn5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptIn6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptIn7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportReceiptOut = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderReceiptOut = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleReceiptOut = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReceiptOut = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableReceiptOut = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowReceiptOut = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellReceiptOut0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptOut1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptOut2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptOut3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptOut4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptOut5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptOut6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptOut7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportReceiptSettlement = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderReceiptSettlement = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleReceiptSettlement = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailReceiptSettlement = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableReceiptSettlement = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowReceiptSettlement = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellReceiptSettlement0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptSettlement1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptSettlement2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptSettlement3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptSettlement4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptSettlement5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptSettlement6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellReceiptSettlement7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportSettlement = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderSettlement = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleSettlement = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailSettlement = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableSettlement = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowSettlement = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellSettlement0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSettlement1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSettlement2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSettlement3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSettlement4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSettlement5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSettlement6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellSettlement7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportKhazena = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderKhazena = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleKhazena = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailKhazena = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableKhazena = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowKhazena = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellKhazena0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellKhazena1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellKhazena2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellKhazena3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellKhazena4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellKhazena5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellKhazena6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellKhazena7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportBankMovement = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderBankMovement = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleBankMovement = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailBankMovement = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableBankMovement = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowBankMovement = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellBankMovement0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellBankMovement1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellBankMovement2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellBankMovement3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellBankMovement4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellBankMovement5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellBankMovement6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellBankMovement7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportAccountMovement = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderAccountMovement = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleAccountMovement = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailAccountMovement = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableAccountMovement = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowAccountMovement = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellAccountMovement0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellAccountMovement9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportJournalGroup = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderJournalGroup = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleJournalGroup = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailJournalGroup = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableJournalGroup = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowJournalGroup = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellJournalGroup0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellJournalGroup1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellJournalGroup2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellJournalGroup3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellJournalGroup4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellJournalGroup5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellJournalGroup6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellJournalGroup7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportStockGroup = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderStockGroup = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleStockGroup = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailStockGroup = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableStockGroup = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowStockGroup = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellStockGroup0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellStockGroup1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellStockGroup2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellStockGroup3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellStockGroup4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellStockGroup5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellStockGroup6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellStockGroup7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellStockGroup8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportItemJard = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderItemJard = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleItemJard = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailItemJard = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableItemJard = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowItemJard = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellItemJard0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellItemJard11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReportFatoraItems = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.GroupHeaderFatoraItems = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTitleFatoraItems = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailFatoraItems = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTableFatoraItems = New DevExpress.XtraReports.UI.XRTable()
        Me.XrRowFatoraItems = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCellFatoraItems0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatoraItems1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatoraItems2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatoraItems3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatoraItems4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatoraItems5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatoraItems6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatoraItems7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCellFatoraItems8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailBand1 = New DevExpress.XtraReports.UI.DetailBand()
        CType(Me.XrTableSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableFatora, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableReceiptIn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableReceiptOut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableReceiptSettlement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableSettlement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableKhazena, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableBankMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableAccountMovement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableJournalGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableStockGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableItemJard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTableFatoraItems, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 20.0!
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.StylePriority.UseTextAlignment = False
        Me.TopMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 20.0!
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.StylePriority.UseTextAlignment = False
        Me.BottomMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitle, Me.XrInfo})
        Me.ReportHeader.HeightF = 150.0!
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.StylePriority.UseTextAlignment = False
        Me.ReportHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitle
        '
        Me.XrTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTitle.Multiline = True
        Me.XrTitle.Name = "XrTitle"
        Me.XrTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrTitle.SizeF = New System.Drawing.SizeF(1129.0!, 30.0!)
        Me.XrTitle.StylePriority.UseFont = False
        Me.XrTitle.StylePriority.UseTextAlignment = False
        Me.XrTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrInfo
        '
        Me.XrInfo.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfo.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 36.0!)
        Me.XrInfo.Multiline = True
        Me.XrInfo.Name = "XrInfo"
        Me.XrInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrInfo.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfo.SizeF = New System.Drawing.SizeF(1129.0!, 106.0!)
        Me.XrInfo.StylePriority.UseFont = False
        Me.XrInfo.StylePriority.UseTextAlignment = False
        Me.XrInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrFooter})
        Me.ReportFooter.HeightF = 150.0!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.StylePriority.UseTextAlignment = False
        Me.ReportFooter.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrFooter
        '
        Me.XrFooter.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFooter.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 6.0!)
        Me.XrFooter.Multiline = True
        Me.XrFooter.Name = "XrFooter"
        Me.XrFooter.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFooter.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrFooter.SizeF = New System.Drawing.SizeF(1129.0!, 138.0!)
        Me.XrFooter.StylePriority.UseFont = False
        Me.XrFooter.StylePriority.UseTextAlignment = False
        Me.XrFooter.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'DetailReportSummary
        '
        Me.DetailReportSummary.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderSummary, Me.DetailSummary})
        Me.DetailReportSummary.DataMember = "Summary"
        Me.DetailReportSummary.Level = 0
        Me.DetailReportSummary.Name = "DetailReportSummary"
        Me.DetailReportSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderSummary
        '
        Me.GroupHeaderSummary.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleSummary})
        Me.GroupHeaderSummary.HeightF = 28.0!
        Me.GroupHeaderSummary.Name = "GroupHeaderSummary"
        Me.GroupHeaderSummary.RepeatEveryPage = True
        Me.GroupHeaderSummary.StylePriority.UseTextAlignment = False
        Me.GroupHeaderSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleSummary
        '
        Me.XrTitleSummary.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleSummary.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleSummary.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleSummary.Multiline = True
        Me.XrTitleSummary.Name = "XrTitleSummary"
        Me.XrTitleSummary.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleSummary.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleSummary.StylePriority.UseBackColor = False
        Me.XrTitleSummary.StylePriority.UseFont = False
        Me.XrTitleSummary.StylePriority.UseTextAlignment = False
        Me.XrTitleSummary.Text = "الملخص المالي"
        Me.XrTitleSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailSummary
        '
        Me.DetailSummary.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableSummary})
        Me.DetailSummary.HeightF = 24.0!
        Me.DetailSummary.Name = "DetailSummary"
        Me.DetailSummary.StylePriority.UseTextAlignment = False
        Me.DetailSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableSummary
        '
        Me.XrTableSummary.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableSummary.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableSummary.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableSummary.Name = "XrTableSummary"
        Me.XrTableSummary.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowSummary})
        Me.XrTableSummary.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableSummary.StylePriority.UseBorders = False
        Me.XrTableSummary.StylePriority.UseFont = False
        Me.XrTableSummary.StylePriority.UseTextAlignment = False
        Me.XrTableSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowSummary
        '
        Me.XrRowSummary.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellSummary0, Me.XrCellSummary1, Me.XrCellSummary2, Me.XrCellSummary3, Me.XrCellSummary4, Me.XrCellSummary5, Me.XrCellSummary6, Me.XrCellSummary7, Me.XrCellSummary8, Me.XrCellSummary9})
        Me.XrRowSummary.Name = "XrRowSummary"
        Me.XrRowSummary.StylePriority.UseTextAlignment = False
        Me.XrRowSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowSummary.Weight = 1.0R
        '
        'XrCellSummary0
        '
        Me.XrCellSummary0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellSummary0.Multiline = True
        Me.XrCellSummary0.Name = "XrCellSummary0"
        Me.XrCellSummary0.StylePriority.UseTextAlignment = False
        Me.XrCellSummary0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary0.Weight = 1.0R
        '
        'XrCellSummary1
        '
        Me.XrCellSummary1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellSummary1.Multiline = True
        Me.XrCellSummary1.Name = "XrCellSummary1"
        Me.XrCellSummary1.StylePriority.UseTextAlignment = False
        Me.XrCellSummary1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary1.Weight = 1.0R
        '
        'XrCellSummary2
        '
        Me.XrCellSummary2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellSummary2.Multiline = True
        Me.XrCellSummary2.Name = "XrCellSummary2"
        Me.XrCellSummary2.StylePriority.UseTextAlignment = False
        Me.XrCellSummary2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary2.Weight = 1.0R
        '
        'XrCellSummary3
        '
        Me.XrCellSummary3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellSummary3.Multiline = True
        Me.XrCellSummary3.Name = "XrCellSummary3"
        Me.XrCellSummary3.StylePriority.UseTextAlignment = False
        Me.XrCellSummary3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary3.Weight = 1.0R
        '
        'XrCellSummary4
        '
        Me.XrCellSummary4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellSummary4.Multiline = True
        Me.XrCellSummary4.Name = "XrCellSummary4"
        Me.XrCellSummary4.StylePriority.UseTextAlignment = False
        Me.XrCellSummary4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary4.Weight = 1.0R
        '
        'XrCellSummary5
        '
        Me.XrCellSummary5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellSummary5.Multiline = True
        Me.XrCellSummary5.Name = "XrCellSummary5"
        Me.XrCellSummary5.StylePriority.UseTextAlignment = False
        Me.XrCellSummary5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary5.Weight = 1.0R
        '
        'XrCellSummary6
        '
        Me.XrCellSummary6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellSummary6.Multiline = True
        Me.XrCellSummary6.Name = "XrCellSummary6"
        Me.XrCellSummary6.StylePriority.UseTextAlignment = False
        Me.XrCellSummary6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary6.Weight = 1.0R
        '
        'XrCellSummary7
        '
        Me.XrCellSummary7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellSummary7.Multiline = True
        Me.XrCellSummary7.Name = "XrCellSummary7"
        Me.XrCellSummary7.StylePriority.UseTextAlignment = False
        Me.XrCellSummary7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary7.Weight = 1.0R
        '
        'XrCellSummary8
        '
        Me.XrCellSummary8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C8]")})
        Me.XrCellSummary8.Multiline = True
        Me.XrCellSummary8.Name = "XrCellSummary8"
        Me.XrCellSummary8.StylePriority.UseTextAlignment = False
        Me.XrCellSummary8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary8.Weight = 1.0R
        '
        'XrCellSummary9
        '
        Me.XrCellSummary9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C9]")})
        Me.XrCellSummary9.Multiline = True
        Me.XrCellSummary9.Name = "XrCellSummary9"
        Me.XrCellSummary9.StylePriority.UseTextAlignment = False
        Me.XrCellSummary9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSummary9.Weight = 1.0R
        '
        'DetailReportFatora
        '
        Me.DetailReportFatora.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderFatora, Me.DetailFatora})
        Me.DetailReportFatora.DataMember = "Fatora"
        Me.DetailReportFatora.Level = 1
        Me.DetailReportFatora.Name = "DetailReportFatora"
        Me.DetailReportFatora.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderFatora
        '
        Me.GroupHeaderFatora.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleFatora})
        Me.GroupHeaderFatora.HeightF = 28.0!
        Me.GroupHeaderFatora.Name = "GroupHeaderFatora"
        Me.GroupHeaderFatora.RepeatEveryPage = True
        Me.GroupHeaderFatora.StylePriority.UseTextAlignment = False
        Me.GroupHeaderFatora.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleFatora
        '
        Me.XrTitleFatora.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleFatora.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleFatora.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleFatora.Multiline = True
        Me.XrTitleFatora.Name = "XrTitleFatora"
        Me.XrTitleFatora.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleFatora.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleFatora.StylePriority.UseBackColor = False
        Me.XrTitleFatora.StylePriority.UseFont = False
        Me.XrTitleFatora.StylePriority.UseTextAlignment = False
        Me.XrTitleFatora.Text = "حركة الفواتير"
        Me.XrTitleFatora.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailFatora
        '
        Me.DetailFatora.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableFatora})
        Me.DetailFatora.HeightF = 24.0!
        Me.DetailFatora.Name = "DetailFatora"
        Me.DetailFatora.StylePriority.UseTextAlignment = False
        Me.DetailFatora.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableFatora
        '
        Me.XrTableFatora.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableFatora.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableFatora.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableFatora.Name = "XrTableFatora"
        Me.XrTableFatora.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowFatora})
        Me.XrTableFatora.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableFatora.StylePriority.UseBorders = False
        Me.XrTableFatora.StylePriority.UseFont = False
        Me.XrTableFatora.StylePriority.UseTextAlignment = False
        Me.XrTableFatora.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowFatora
        '
        Me.XrRowFatora.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellFatora0, Me.XrCellFatora1, Me.XrCellFatora2, Me.XrCellFatora3, Me.XrCellFatora4, Me.XrCellFatora5, Me.XrCellFatora6, Me.XrCellFatora7, Me.XrCellFatora8, Me.XrCellFatora9, Me.XrCellFatora10, Me.XrCellFatora11})
        Me.XrRowFatora.Name = "XrRowFatora"
        Me.XrRowFatora.StylePriority.UseTextAlignment = False
        Me.XrRowFatora.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowFatora.Weight = 1.0R
        '
        'XrCellFatora0
        '
        Me.XrCellFatora0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellFatora0.Multiline = True
        Me.XrCellFatora0.Name = "XrCellFatora0"
        Me.XrCellFatora0.StylePriority.UseTextAlignment = False
        Me.XrCellFatora0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora0.Weight = 1.0R
        '
        'XrCellFatora1
        '
        Me.XrCellFatora1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellFatora1.Multiline = True
        Me.XrCellFatora1.Name = "XrCellFatora1"
        Me.XrCellFatora1.StylePriority.UseTextAlignment = False
        Me.XrCellFatora1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora1.Weight = 1.0R
        '
        'XrCellFatora2
        '
        Me.XrCellFatora2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellFatora2.Multiline = True
        Me.XrCellFatora2.Name = "XrCellFatora2"
        Me.XrCellFatora2.StylePriority.UseTextAlignment = False
        Me.XrCellFatora2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora2.Weight = 1.0R
        '
        'XrCellFatora3
        '
        Me.XrCellFatora3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellFatora3.Multiline = True
        Me.XrCellFatora3.Name = "XrCellFatora3"
        Me.XrCellFatora3.StylePriority.UseTextAlignment = False
        Me.XrCellFatora3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora3.Weight = 1.0R
        '
        'XrCellFatora4
        '
        Me.XrCellFatora4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellFatora4.Multiline = True
        Me.XrCellFatora4.Name = "XrCellFatora4"
        Me.XrCellFatora4.StylePriority.UseTextAlignment = False
        Me.XrCellFatora4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora4.Weight = 1.0R
        '
        'XrCellFatora5
        '
        Me.XrCellFatora5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellFatora5.Multiline = True
        Me.XrCellFatora5.Name = "XrCellFatora5"
        Me.XrCellFatora5.StylePriority.UseTextAlignment = False
        Me.XrCellFatora5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora5.Weight = 1.0R
        '
        'XrCellFatora6
        '
        Me.XrCellFatora6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellFatora6.Multiline = True
        Me.XrCellFatora6.Name = "XrCellFatora6"
        Me.XrCellFatora6.StylePriority.UseTextAlignment = False
        Me.XrCellFatora6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora6.Weight = 1.0R
        '
        'XrCellFatora7
        '
        Me.XrCellFatora7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellFatora7.Multiline = True
        Me.XrCellFatora7.Name = "XrCellFatora7"
        Me.XrCellFatora7.StylePriority.UseTextAlignment = False
        Me.XrCellFatora7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora7.Weight = 1.0R
        '
        'XrCellFatora8
        '
        Me.XrCellFatora8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C8]")})
        Me.XrCellFatora8.Multiline = True
        Me.XrCellFatora8.Name = "XrCellFatora8"
        Me.XrCellFatora8.StylePriority.UseTextAlignment = False
        Me.XrCellFatora8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora8.Weight = 1.0R
        '
        'XrCellFatora9
        '
        Me.XrCellFatora9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C9]")})
        Me.XrCellFatora9.Multiline = True
        Me.XrCellFatora9.Name = "XrCellFatora9"
        Me.XrCellFatora9.StylePriority.UseTextAlignment = False
        Me.XrCellFatora9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora9.Weight = 1.0R
        '
        'XrCellFatora10
        '
        Me.XrCellFatora10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C10]")})
        Me.XrCellFatora10.Multiline = True
        Me.XrCellFatora10.Name = "XrCellFatora10"
        Me.XrCellFatora10.StylePriority.UseTextAlignment = False
        Me.XrCellFatora10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora10.Weight = 1.0R
        '
        'XrCellFatora11
        '
        Me.XrCellFatora11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C11]")})
        Me.XrCellFatora11.Multiline = True
        Me.XrCellFatora11.Name = "XrCellFatora11"
        Me.XrCellFatora11.StylePriority.UseTextAlignment = False
        Me.XrCellFatora11.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatora11.Weight = 1.0R
        '
        'DetailReportReceiptIn
        '
        Me.DetailReportReceiptIn.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderReceiptIn, Me.DetailReceiptIn})
        Me.DetailReportReceiptIn.DataMember = "ReceiptIn"
        Me.DetailReportReceiptIn.Level = 2
        Me.DetailReportReceiptIn.Name = "DetailReportReceiptIn"
        Me.DetailReportReceiptIn.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderReceiptIn
        '
        Me.GroupHeaderReceiptIn.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleReceiptIn})
        Me.GroupHeaderReceiptIn.HeightF = 28.0!
        Me.GroupHeaderReceiptIn.Name = "GroupHeaderReceiptIn"
        Me.GroupHeaderReceiptIn.RepeatEveryPage = True
        Me.GroupHeaderReceiptIn.StylePriority.UseTextAlignment = False
        Me.GroupHeaderReceiptIn.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleReceiptIn
        '
        Me.XrTitleReceiptIn.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleReceiptIn.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleReceiptIn.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleReceiptIn.Multiline = True
        Me.XrTitleReceiptIn.Name = "XrTitleReceiptIn"
        Me.XrTitleReceiptIn.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleReceiptIn.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleReceiptIn.StylePriority.UseBackColor = False
        Me.XrTitleReceiptIn.StylePriority.UseFont = False
        Me.XrTitleReceiptIn.StylePriority.UseTextAlignment = False
        Me.XrTitleReceiptIn.Text = "حركة الإيصالات"
        Me.XrTitleReceiptIn.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailReceiptIn
        '
        Me.DetailReceiptIn.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableReceiptIn})
        Me.DetailReceiptIn.HeightF = 24.0!
        Me.DetailReceiptIn.Name = "DetailReceiptIn"
        Me.DetailReceiptIn.StylePriority.UseTextAlignment = False
        Me.DetailReceiptIn.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableReceiptIn
        '
        Me.XrTableReceiptIn.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableReceiptIn.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableReceiptIn.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableReceiptIn.Name = "XrTableReceiptIn"
        Me.XrTableReceiptIn.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowReceiptIn})
        Me.XrTableReceiptIn.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableReceiptIn.StylePriority.UseBorders = False
        Me.XrTableReceiptIn.StylePriority.UseFont = False
        Me.XrTableReceiptIn.StylePriority.UseTextAlignment = False
        Me.XrTableReceiptIn.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowReceiptIn
        '
        Me.XrRowReceiptIn.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellReceiptIn0, Me.XrCellReceiptIn1, Me.XrCellReceiptIn2, Me.XrCellReceiptIn3, Me.XrCellReceiptIn4, Me.XrCellReceiptIn5, Me.XrCellReceiptIn6, Me.XrCellReceiptIn7})
        Me.XrRowReceiptIn.Name = "XrRowReceiptIn"
        Me.XrRowReceiptIn.StylePriority.UseTextAlignment = False
        Me.XrRowReceiptIn.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowReceiptIn.Weight = 1.0R
        '
        'XrCellReceiptIn0
        '
        Me.XrCellReceiptIn0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellReceiptIn0.Multiline = True
        Me.XrCellReceiptIn0.Name = "XrCellReceiptIn0"
        Me.XrCellReceiptIn0.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptIn0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptIn0.Weight = 1.0R
        '
        'XrCellReceiptIn1
        '
        Me.XrCellReceiptIn1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellReceiptIn1.Multiline = True
        Me.XrCellReceiptIn1.Name = "XrCellReceiptIn1"
        Me.XrCellReceiptIn1.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptIn1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptIn1.Weight = 1.0R
        '
        'XrCellReceiptIn2
        '
        Me.XrCellReceiptIn2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellReceiptIn2.Multiline = True
        Me.XrCellReceiptIn2.Name = "XrCellReceiptIn2"
        Me.XrCellReceiptIn2.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptIn2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptIn2.Weight = 1.0R
        '
        'XrCellReceiptIn3
        '
        Me.XrCellReceiptIn3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellReceiptIn3.Multiline = True
        Me.XrCellReceiptIn3.Name = "XrCellReceiptIn3"
        Me.XrCellReceiptIn3.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptIn3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptIn3.Weight = 1.0R
        '
        'XrCellReceiptIn4
        '
        Me.XrCellReceiptIn4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellReceiptIn4.Multiline = True
        Me.XrCellReceiptIn4.Name = "XrCellReceiptIn4"
        Me.XrCellReceiptIn4.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptIn4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptIn4.Weight = 1.0R
        '
        'XrCellReceiptIn5
        '
        Me.XrCellReceiptIn5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellReceiptIn5.Multiline = True
        Me.XrCellReceiptIn5.Name = "XrCellReceiptIn5"
        Me.XrCellReceiptIn5.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptIn5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptIn5.Weight = 1.0R
        '
        'XrCellReceiptIn6
        '
        Me.XrCellReceiptIn6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellReceiptIn6.Multiline = True
        Me.XrCellReceiptIn6.Name = "XrCellReceiptIn6"
        Me.XrCellReceiptIn6.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptIn6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptIn6.Weight = 1.0R
        '
        'XrCellReceiptIn7
        '
        Me.XrCellReceiptIn7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellReceiptIn7.Multiline = True
        Me.XrCellReceiptIn7.Name = "XrCellReceiptIn7"
        Me.XrCellReceiptIn7.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptIn7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptIn7.Weight = 1.0R
        '
        'DetailReportReceiptOut
        '
        Me.DetailReportReceiptOut.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderReceiptOut, Me.DetailReceiptOut})
        Me.DetailReportReceiptOut.DataMember = "ReceiptOut"
        Me.DetailReportReceiptOut.Level = 3
        Me.DetailReportReceiptOut.Name = "DetailReportReceiptOut"
        Me.DetailReportReceiptOut.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderReceiptOut
        '
        Me.GroupHeaderReceiptOut.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleReceiptOut})
        Me.GroupHeaderReceiptOut.HeightF = 28.0!
        Me.GroupHeaderReceiptOut.Name = "GroupHeaderReceiptOut"
        Me.GroupHeaderReceiptOut.RepeatEveryPage = True
        Me.GroupHeaderReceiptOut.StylePriority.UseTextAlignment = False
        Me.GroupHeaderReceiptOut.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleReceiptOut
        '
        Me.XrTitleReceiptOut.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleReceiptOut.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleReceiptOut.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleReceiptOut.Multiline = True
        Me.XrTitleReceiptOut.Name = "XrTitleReceiptOut"
        Me.XrTitleReceiptOut.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleReceiptOut.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleReceiptOut.StylePriority.UseBackColor = False
        Me.XrTitleReceiptOut.StylePriority.UseFont = False
        Me.XrTitleReceiptOut.StylePriority.UseTextAlignment = False
        Me.XrTitleReceiptOut.Text = "حركة المستخدمين"
        Me.XrTitleReceiptOut.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailReceiptOut
        '
        Me.DetailReceiptOut.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableReceiptOut})
        Me.DetailReceiptOut.HeightF = 24.0!
        Me.DetailReceiptOut.Name = "DetailReceiptOut"
        Me.DetailReceiptOut.StylePriority.UseTextAlignment = False
        Me.DetailReceiptOut.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableReceiptOut
        '
        Me.XrTableReceiptOut.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableReceiptOut.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableReceiptOut.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableReceiptOut.Name = "XrTableReceiptOut"
        Me.XrTableReceiptOut.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowReceiptOut})
        Me.XrTableReceiptOut.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableReceiptOut.StylePriority.UseBorders = False
        Me.XrTableReceiptOut.StylePriority.UseFont = False
        Me.XrTableReceiptOut.StylePriority.UseTextAlignment = False
        Me.XrTableReceiptOut.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowReceiptOut
        '
        Me.XrRowReceiptOut.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellReceiptOut0, Me.XrCellReceiptOut1, Me.XrCellReceiptOut2, Me.XrCellReceiptOut3, Me.XrCellReceiptOut4, Me.XrCellReceiptOut5, Me.XrCellReceiptOut6, Me.XrCellReceiptOut7})
        Me.XrRowReceiptOut.Name = "XrRowReceiptOut"
        Me.XrRowReceiptOut.StylePriority.UseTextAlignment = False
        Me.XrRowReceiptOut.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowReceiptOut.Weight = 1.0R
        '
        'XrCellReceiptOut0
        '
        Me.XrCellReceiptOut0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellReceiptOut0.Multiline = True
        Me.XrCellReceiptOut0.Name = "XrCellReceiptOut0"
        Me.XrCellReceiptOut0.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptOut0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptOut0.Weight = 1.0R
        '
        'XrCellReceiptOut1
        '
        Me.XrCellReceiptOut1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellReceiptOut1.Multiline = True
        Me.XrCellReceiptOut1.Name = "XrCellReceiptOut1"
        Me.XrCellReceiptOut1.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptOut1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptOut1.Weight = 1.0R
        '
        'XrCellReceiptOut2
        '
        Me.XrCellReceiptOut2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellReceiptOut2.Multiline = True
        Me.XrCellReceiptOut2.Name = "XrCellReceiptOut2"
        Me.XrCellReceiptOut2.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptOut2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptOut2.Weight = 1.0R
        '
        'XrCellReceiptOut3
        '
        Me.XrCellReceiptOut3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellReceiptOut3.Multiline = True
        Me.XrCellReceiptOut3.Name = "XrCellReceiptOut3"
        Me.XrCellReceiptOut3.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptOut3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptOut3.Weight = 1.0R
        '
        'XrCellReceiptOut4
        '
        Me.XrCellReceiptOut4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellReceiptOut4.Multiline = True
        Me.XrCellReceiptOut4.Name = "XrCellReceiptOut4"
        Me.XrCellReceiptOut4.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptOut4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptOut4.Weight = 1.0R
        '
        'XrCellReceiptOut5
        '
        Me.XrCellReceiptOut5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellReceiptOut5.Multiline = True
        Me.XrCellReceiptOut5.Name = "XrCellReceiptOut5"
        Me.XrCellReceiptOut5.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptOut5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptOut5.Weight = 1.0R
        '
        'XrCellReceiptOut6
        '
        Me.XrCellReceiptOut6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellReceiptOut6.Multiline = True
        Me.XrCellReceiptOut6.Name = "XrCellReceiptOut6"
        Me.XrCellReceiptOut6.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptOut6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptOut6.Weight = 1.0R
        '
        'XrCellReceiptOut7
        '
        Me.XrCellReceiptOut7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellReceiptOut7.Multiline = True
        Me.XrCellReceiptOut7.Name = "XrCellReceiptOut7"
        Me.XrCellReceiptOut7.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptOut7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptOut7.Weight = 1.0R
        '
        'DetailReportReceiptSettlement
        '
        Me.DetailReportReceiptSettlement.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderReceiptSettlement, Me.DetailReceiptSettlement})
        Me.DetailReportReceiptSettlement.DataMember = "ReceiptSettlement"
        Me.DetailReportReceiptSettlement.Level = 4
        Me.DetailReportReceiptSettlement.Name = "DetailReportReceiptSettlement"
        Me.DetailReportReceiptSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderReceiptSettlement
        '
        Me.GroupHeaderReceiptSettlement.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleReceiptSettlement})
        Me.GroupHeaderReceiptSettlement.HeightF = 28.0!
        Me.GroupHeaderReceiptSettlement.Name = "GroupHeaderReceiptSettlement"
        Me.GroupHeaderReceiptSettlement.RepeatEveryPage = True
        Me.GroupHeaderReceiptSettlement.StylePriority.UseTextAlignment = False
        Me.GroupHeaderReceiptSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleReceiptSettlement
        '
        Me.XrTitleReceiptSettlement.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleReceiptSettlement.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleReceiptSettlement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleReceiptSettlement.Multiline = True
        Me.XrTitleReceiptSettlement.Name = "XrTitleReceiptSettlement"
        Me.XrTitleReceiptSettlement.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleReceiptSettlement.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleReceiptSettlement.StylePriority.UseBackColor = False
        Me.XrTitleReceiptSettlement.StylePriority.UseFont = False
        Me.XrTitleReceiptSettlement.StylePriority.UseTextAlignment = False
        Me.XrTitleReceiptSettlement.Text = "ملخص الدخل"
        Me.XrTitleReceiptSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailReceiptSettlement
        '
        Me.DetailReceiptSettlement.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableReceiptSettlement})
        Me.DetailReceiptSettlement.HeightF = 24.0!
        Me.DetailReceiptSettlement.Name = "DetailReceiptSettlement"
        Me.DetailReceiptSettlement.StylePriority.UseTextAlignment = False
        Me.DetailReceiptSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableReceiptSettlement
        '
        Me.XrTableReceiptSettlement.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableReceiptSettlement.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableReceiptSettlement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableReceiptSettlement.Name = "XrTableReceiptSettlement"
        Me.XrTableReceiptSettlement.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowReceiptSettlement})
        Me.XrTableReceiptSettlement.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableReceiptSettlement.StylePriority.UseBorders = False
        Me.XrTableReceiptSettlement.StylePriority.UseFont = False
        Me.XrTableReceiptSettlement.StylePriority.UseTextAlignment = False
        Me.XrTableReceiptSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowReceiptSettlement
        '
        Me.XrRowReceiptSettlement.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellReceiptSettlement0, Me.XrCellReceiptSettlement1, Me.XrCellReceiptSettlement2, Me.XrCellReceiptSettlement3, Me.XrCellReceiptSettlement4, Me.XrCellReceiptSettlement5, Me.XrCellReceiptSettlement6, Me.XrCellReceiptSettlement7})
        Me.XrRowReceiptSettlement.Name = "XrRowReceiptSettlement"
        Me.XrRowReceiptSettlement.StylePriority.UseTextAlignment = False
        Me.XrRowReceiptSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowReceiptSettlement.Weight = 1.0R
        '
        'XrCellReceiptSettlement0
        '
        Me.XrCellReceiptSettlement0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellReceiptSettlement0.Multiline = True
        Me.XrCellReceiptSettlement0.Name = "XrCellReceiptSettlement0"
        Me.XrCellReceiptSettlement0.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptSettlement0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptSettlement0.Weight = 1.0R
        '
        'XrCellReceiptSettlement1
        '
        Me.XrCellReceiptSettlement1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellReceiptSettlement1.Multiline = True
        Me.XrCellReceiptSettlement1.Name = "XrCellReceiptSettlement1"
        Me.XrCellReceiptSettlement1.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptSettlement1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptSettlement1.Weight = 1.0R
        '
        'XrCellReceiptSettlement2
        '
        Me.XrCellReceiptSettlement2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellReceiptSettlement2.Multiline = True
        Me.XrCellReceiptSettlement2.Name = "XrCellReceiptSettlement2"
        Me.XrCellReceiptSettlement2.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptSettlement2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptSettlement2.Weight = 1.0R
        '
        'XrCellReceiptSettlement3
        '
        Me.XrCellReceiptSettlement3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellReceiptSettlement3.Multiline = True
        Me.XrCellReceiptSettlement3.Name = "XrCellReceiptSettlement3"
        Me.XrCellReceiptSettlement3.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptSettlement3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptSettlement3.Weight = 1.0R
        '
        'XrCellReceiptSettlement4
        '
        Me.XrCellReceiptSettlement4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellReceiptSettlement4.Multiline = True
        Me.XrCellReceiptSettlement4.Name = "XrCellReceiptSettlement4"
        Me.XrCellReceiptSettlement4.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptSettlement4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptSettlement4.Weight = 1.0R
        '
        'XrCellReceiptSettlement5
        '
        Me.XrCellReceiptSettlement5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellReceiptSettlement5.Multiline = True
        Me.XrCellReceiptSettlement5.Name = "XrCellReceiptSettlement5"
        Me.XrCellReceiptSettlement5.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptSettlement5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptSettlement5.Weight = 1.0R
        '
        'XrCellReceiptSettlement6
        '
        Me.XrCellReceiptSettlement6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellReceiptSettlement6.Multiline = True
        Me.XrCellReceiptSettlement6.Name = "XrCellReceiptSettlement6"
        Me.XrCellReceiptSettlement6.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptSettlement6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptSettlement6.Weight = 1.0R
        '
        'XrCellReceiptSettlement7
        '
        Me.XrCellReceiptSettlement7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellReceiptSettlement7.Multiline = True
        Me.XrCellReceiptSettlement7.Name = "XrCellReceiptSettlement7"
        Me.XrCellReceiptSettlement7.StylePriority.UseTextAlignment = False
        Me.XrCellReceiptSettlement7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellReceiptSettlement7.Weight = 1.0R
        '
        'DetailReportSettlement
        '
        Me.DetailReportSettlement.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderSettlement, Me.DetailSettlement})
        Me.DetailReportSettlement.DataMember = "Settlement"
        Me.DetailReportSettlement.Level = 5
        Me.DetailReportSettlement.Name = "DetailReportSettlement"
        Me.DetailReportSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderSettlement
        '
        Me.GroupHeaderSettlement.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleSettlement})
        Me.GroupHeaderSettlement.HeightF = 28.0!
        Me.GroupHeaderSettlement.Name = "GroupHeaderSettlement"
        Me.GroupHeaderSettlement.RepeatEveryPage = True
        Me.GroupHeaderSettlement.StylePriority.UseTextAlignment = False
        Me.GroupHeaderSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleSettlement
        '
        Me.XrTitleSettlement.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleSettlement.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleSettlement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleSettlement.Multiline = True
        Me.XrTitleSettlement.Name = "XrTitleSettlement"
        Me.XrTitleSettlement.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleSettlement.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleSettlement.StylePriority.UseBackColor = False
        Me.XrTitleSettlement.StylePriority.UseFont = False
        Me.XrTitleSettlement.StylePriority.UseTextAlignment = False
        Me.XrTitleSettlement.Text = "تحليل تسوية الخزينة"
        Me.XrTitleSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailSettlement
        '
        Me.DetailSettlement.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableSettlement})
        Me.DetailSettlement.HeightF = 24.0!
        Me.DetailSettlement.Name = "DetailSettlement"
        Me.DetailSettlement.StylePriority.UseTextAlignment = False
        Me.DetailSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableSettlement
        '
        Me.XrTableSettlement.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableSettlement.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableSettlement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableSettlement.Name = "XrTableSettlement"
        Me.XrTableSettlement.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowSettlement})
        Me.XrTableSettlement.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableSettlement.StylePriority.UseBorders = False
        Me.XrTableSettlement.StylePriority.UseFont = False
        Me.XrTableSettlement.StylePriority.UseTextAlignment = False
        Me.XrTableSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowSettlement
        '
        Me.XrRowSettlement.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellSettlement0, Me.XrCellSettlement1, Me.XrCellSettlement2, Me.XrCellSettlement3, Me.XrCellSettlement4, Me.XrCellSettlement5, Me.XrCellSettlement6, Me.XrCellSettlement7})
        Me.XrRowSettlement.Name = "XrRowSettlement"
        Me.XrRowSettlement.StylePriority.UseTextAlignment = False
        Me.XrRowSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowSettlement.Weight = 1.0R
        '
        'XrCellSettlement0
        '
        Me.XrCellSettlement0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellSettlement0.Multiline = True
        Me.XrCellSettlement0.Name = "XrCellSettlement0"
        Me.XrCellSettlement0.StylePriority.UseTextAlignment = False
        Me.XrCellSettlement0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSettlement0.Weight = 1.0R
        '
        'XrCellSettlement1
        '
        Me.XrCellSettlement1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellSettlement1.Multiline = True
        Me.XrCellSettlement1.Name = "XrCellSettlement1"
        Me.XrCellSettlement1.StylePriority.UseTextAlignment = False
        Me.XrCellSettlement1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSettlement1.Weight = 1.0R
        '
        'XrCellSettlement2
        '
        Me.XrCellSettlement2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellSettlement2.Multiline = True
        Me.XrCellSettlement2.Name = "XrCellSettlement2"
        Me.XrCellSettlement2.StylePriority.UseTextAlignment = False
        Me.XrCellSettlement2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSettlement2.Weight = 1.0R
        '
        'XrCellSettlement3
        '
        Me.XrCellSettlement3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellSettlement3.Multiline = True
        Me.XrCellSettlement3.Name = "XrCellSettlement3"
        Me.XrCellSettlement3.StylePriority.UseTextAlignment = False
        Me.XrCellSettlement3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSettlement3.Weight = 1.0R
        '
        'XrCellSettlement4
        '
        Me.XrCellSettlement4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellSettlement4.Multiline = True
        Me.XrCellSettlement4.Name = "XrCellSettlement4"
        Me.XrCellSettlement4.StylePriority.UseTextAlignment = False
        Me.XrCellSettlement4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSettlement4.Weight = 1.0R
        '
        'XrCellSettlement5
        '
        Me.XrCellSettlement5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellSettlement5.Multiline = True
        Me.XrCellSettlement5.Name = "XrCellSettlement5"
        Me.XrCellSettlement5.StylePriority.UseTextAlignment = False
        Me.XrCellSettlement5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSettlement5.Weight = 1.0R
        '
        'XrCellSettlement6
        '
        Me.XrCellSettlement6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellSettlement6.Multiline = True
        Me.XrCellSettlement6.Name = "XrCellSettlement6"
        Me.XrCellSettlement6.StylePriority.UseTextAlignment = False
        Me.XrCellSettlement6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSettlement6.Weight = 1.0R
        '
        'XrCellSettlement7
        '
        Me.XrCellSettlement7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellSettlement7.Multiline = True
        Me.XrCellSettlement7.Name = "XrCellSettlement7"
        Me.XrCellSettlement7.StylePriority.UseTextAlignment = False
        Me.XrCellSettlement7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellSettlement7.Weight = 1.0R
        '
        'DetailReportKhazena
        '
        Me.DetailReportKhazena.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderKhazena, Me.DetailKhazena})
        Me.DetailReportKhazena.DataMember = "Khazena"
        Me.DetailReportKhazena.Level = 6
        Me.DetailReportKhazena.Name = "DetailReportKhazena"
        Me.DetailReportKhazena.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderKhazena
        '
        Me.GroupHeaderKhazena.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleKhazena})
        Me.GroupHeaderKhazena.HeightF = 28.0!
        Me.GroupHeaderKhazena.Name = "GroupHeaderKhazena"
        Me.GroupHeaderKhazena.RepeatEveryPage = True
        Me.GroupHeaderKhazena.StylePriority.UseTextAlignment = False
        Me.GroupHeaderKhazena.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleKhazena
        '
        Me.XrTitleKhazena.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleKhazena.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleKhazena.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleKhazena.Multiline = True
        Me.XrTitleKhazena.Name = "XrTitleKhazena"
        Me.XrTitleKhazena.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleKhazena.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleKhazena.StylePriority.UseBackColor = False
        Me.XrTitleKhazena.StylePriority.UseFont = False
        Me.XrTitleKhazena.StylePriority.UseTextAlignment = False
        Me.XrTitleKhazena.Text = "حركة الخزينة"
        Me.XrTitleKhazena.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailKhazena
        '
        Me.DetailKhazena.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableKhazena})
        Me.DetailKhazena.HeightF = 24.0!
        Me.DetailKhazena.Name = "DetailKhazena"
        Me.DetailKhazena.StylePriority.UseTextAlignment = False
        Me.DetailKhazena.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableKhazena
        '
        Me.XrTableKhazena.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableKhazena.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableKhazena.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableKhazena.Name = "XrTableKhazena"
        Me.XrTableKhazena.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowKhazena})
        Me.XrTableKhazena.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableKhazena.StylePriority.UseBorders = False
        Me.XrTableKhazena.StylePriority.UseFont = False
        Me.XrTableKhazena.StylePriority.UseTextAlignment = False
        Me.XrTableKhazena.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowKhazena
        '
        Me.XrRowKhazena.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellKhazena0, Me.XrCellKhazena1, Me.XrCellKhazena2, Me.XrCellKhazena3, Me.XrCellKhazena4, Me.XrCellKhazena5, Me.XrCellKhazena6, Me.XrCellKhazena7})
        Me.XrRowKhazena.Name = "XrRowKhazena"
        Me.XrRowKhazena.StylePriority.UseTextAlignment = False
        Me.XrRowKhazena.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowKhazena.Weight = 1.0R
        '
        'XrCellKhazena0
        '
        Me.XrCellKhazena0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellKhazena0.Multiline = True
        Me.XrCellKhazena0.Name = "XrCellKhazena0"
        Me.XrCellKhazena0.StylePriority.UseTextAlignment = False
        Me.XrCellKhazena0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellKhazena0.Weight = 1.0R
        '
        'XrCellKhazena1
        '
        Me.XrCellKhazena1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellKhazena1.Multiline = True
        Me.XrCellKhazena1.Name = "XrCellKhazena1"
        Me.XrCellKhazena1.StylePriority.UseTextAlignment = False
        Me.XrCellKhazena1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellKhazena1.Weight = 1.0R
        '
        'XrCellKhazena2
        '
        Me.XrCellKhazena2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellKhazena2.Multiline = True
        Me.XrCellKhazena2.Name = "XrCellKhazena2"
        Me.XrCellKhazena2.StylePriority.UseTextAlignment = False
        Me.XrCellKhazena2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellKhazena2.Weight = 1.0R
        '
        'XrCellKhazena3
        '
        Me.XrCellKhazena3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellKhazena3.Multiline = True
        Me.XrCellKhazena3.Name = "XrCellKhazena3"
        Me.XrCellKhazena3.StylePriority.UseTextAlignment = False
        Me.XrCellKhazena3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellKhazena3.Weight = 1.0R
        '
        'XrCellKhazena4
        '
        Me.XrCellKhazena4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellKhazena4.Multiline = True
        Me.XrCellKhazena4.Name = "XrCellKhazena4"
        Me.XrCellKhazena4.StylePriority.UseTextAlignment = False
        Me.XrCellKhazena4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellKhazena4.Weight = 1.0R
        '
        'XrCellKhazena5
        '
        Me.XrCellKhazena5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellKhazena5.Multiline = True
        Me.XrCellKhazena5.Name = "XrCellKhazena5"
        Me.XrCellKhazena5.StylePriority.UseTextAlignment = False
        Me.XrCellKhazena5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellKhazena5.Weight = 1.0R
        '
        'XrCellKhazena6
        '
        Me.XrCellKhazena6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellKhazena6.Multiline = True
        Me.XrCellKhazena6.Name = "XrCellKhazena6"
        Me.XrCellKhazena6.StylePriority.UseTextAlignment = False
        Me.XrCellKhazena6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellKhazena6.Weight = 1.0R
        '
        'XrCellKhazena7
        '
        Me.XrCellKhazena7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellKhazena7.Multiline = True
        Me.XrCellKhazena7.Name = "XrCellKhazena7"
        Me.XrCellKhazena7.StylePriority.UseTextAlignment = False
        Me.XrCellKhazena7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellKhazena7.Weight = 1.0R
        '
        'DetailReportBankMovement
        '
        Me.DetailReportBankMovement.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderBankMovement, Me.DetailBankMovement})
        Me.DetailReportBankMovement.DataMember = "BankMovement"
        Me.DetailReportBankMovement.Level = 7
        Me.DetailReportBankMovement.Name = "DetailReportBankMovement"
        Me.DetailReportBankMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderBankMovement
        '
        Me.GroupHeaderBankMovement.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleBankMovement})
        Me.GroupHeaderBankMovement.HeightF = 28.0!
        Me.GroupHeaderBankMovement.Name = "GroupHeaderBankMovement"
        Me.GroupHeaderBankMovement.RepeatEveryPage = True
        Me.GroupHeaderBankMovement.StylePriority.UseTextAlignment = False
        Me.GroupHeaderBankMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleBankMovement
        '
        Me.XrTitleBankMovement.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleBankMovement.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleBankMovement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleBankMovement.Multiline = True
        Me.XrTitleBankMovement.Name = "XrTitleBankMovement"
        Me.XrTitleBankMovement.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleBankMovement.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleBankMovement.StylePriority.UseBackColor = False
        Me.XrTitleBankMovement.StylePriority.UseFont = False
        Me.XrTitleBankMovement.StylePriority.UseTextAlignment = False
        Me.XrTitleBankMovement.Text = "حركة المصرف"
        Me.XrTitleBankMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailBankMovement
        '
        Me.DetailBankMovement.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableBankMovement})
        Me.DetailBankMovement.HeightF = 24.0!
        Me.DetailBankMovement.Name = "DetailBankMovement"
        Me.DetailBankMovement.StylePriority.UseTextAlignment = False
        Me.DetailBankMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableBankMovement
        '
        Me.XrTableBankMovement.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableBankMovement.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableBankMovement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableBankMovement.Name = "XrTableBankMovement"
        Me.XrTableBankMovement.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowBankMovement})
        Me.XrTableBankMovement.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableBankMovement.StylePriority.UseBorders = False
        Me.XrTableBankMovement.StylePriority.UseFont = False
        Me.XrTableBankMovement.StylePriority.UseTextAlignment = False
        Me.XrTableBankMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowBankMovement
        '
        Me.XrRowBankMovement.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellBankMovement0, Me.XrCellBankMovement1, Me.XrCellBankMovement2, Me.XrCellBankMovement3, Me.XrCellBankMovement4, Me.XrCellBankMovement5, Me.XrCellBankMovement6, Me.XrCellBankMovement7})
        Me.XrRowBankMovement.Name = "XrRowBankMovement"
        Me.XrRowBankMovement.StylePriority.UseTextAlignment = False
        Me.XrRowBankMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowBankMovement.Weight = 1.0R
        '
        'XrCellBankMovement0
        '
        Me.XrCellBankMovement0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellBankMovement0.Multiline = True
        Me.XrCellBankMovement0.Name = "XrCellBankMovement0"
        Me.XrCellBankMovement0.StylePriority.UseTextAlignment = False
        Me.XrCellBankMovement0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellBankMovement0.Weight = 1.0R
        '
        'XrCellBankMovement1
        '
        Me.XrCellBankMovement1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellBankMovement1.Multiline = True
        Me.XrCellBankMovement1.Name = "XrCellBankMovement1"
        Me.XrCellBankMovement1.StylePriority.UseTextAlignment = False
        Me.XrCellBankMovement1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellBankMovement1.Weight = 1.0R
        '
        'XrCellBankMovement2
        '
        Me.XrCellBankMovement2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellBankMovement2.Multiline = True
        Me.XrCellBankMovement2.Name = "XrCellBankMovement2"
        Me.XrCellBankMovement2.StylePriority.UseTextAlignment = False
        Me.XrCellBankMovement2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellBankMovement2.Weight = 1.0R
        '
        'XrCellBankMovement3
        '
        Me.XrCellBankMovement3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellBankMovement3.Multiline = True
        Me.XrCellBankMovement3.Name = "XrCellBankMovement3"
        Me.XrCellBankMovement3.StylePriority.UseTextAlignment = False
        Me.XrCellBankMovement3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellBankMovement3.Weight = 1.0R
        '
        'XrCellBankMovement4
        '
        Me.XrCellBankMovement4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellBankMovement4.Multiline = True
        Me.XrCellBankMovement4.Name = "XrCellBankMovement4"
        Me.XrCellBankMovement4.StylePriority.UseTextAlignment = False
        Me.XrCellBankMovement4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellBankMovement4.Weight = 1.0R
        '
        'XrCellBankMovement5
        '
        Me.XrCellBankMovement5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellBankMovement5.Multiline = True
        Me.XrCellBankMovement5.Name = "XrCellBankMovement5"
        Me.XrCellBankMovement5.StylePriority.UseTextAlignment = False
        Me.XrCellBankMovement5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellBankMovement5.Weight = 1.0R
        '
        'XrCellBankMovement6
        '
        Me.XrCellBankMovement6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellBankMovement6.Multiline = True
        Me.XrCellBankMovement6.Name = "XrCellBankMovement6"
        Me.XrCellBankMovement6.StylePriority.UseTextAlignment = False
        Me.XrCellBankMovement6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellBankMovement6.Weight = 1.0R
        '
        'XrCellBankMovement7
        '
        Me.XrCellBankMovement7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellBankMovement7.Multiline = True
        Me.XrCellBankMovement7.Name = "XrCellBankMovement7"
        Me.XrCellBankMovement7.StylePriority.UseTextAlignment = False
        Me.XrCellBankMovement7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellBankMovement7.Weight = 1.0R
        '
        'DetailReportAccountMovement
        '
        Me.DetailReportAccountMovement.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderAccountMovement, Me.DetailAccountMovement})
        Me.DetailReportAccountMovement.DataMember = "AccountMovement"
        Me.DetailReportAccountMovement.Level = 8
        Me.DetailReportAccountMovement.Name = "DetailReportAccountMovement"
        Me.DetailReportAccountMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderAccountMovement
        '
        Me.GroupHeaderAccountMovement.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleAccountMovement})
        Me.GroupHeaderAccountMovement.HeightF = 28.0!
        Me.GroupHeaderAccountMovement.Name = "GroupHeaderAccountMovement"
        Me.GroupHeaderAccountMovement.RepeatEveryPage = True
        Me.GroupHeaderAccountMovement.StylePriority.UseTextAlignment = False
        Me.GroupHeaderAccountMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleAccountMovement
        '
        Me.XrTitleAccountMovement.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleAccountMovement.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleAccountMovement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleAccountMovement.Multiline = True
        Me.XrTitleAccountMovement.Name = "XrTitleAccountMovement"
        Me.XrTitleAccountMovement.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleAccountMovement.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleAccountMovement.StylePriority.UseBackColor = False
        Me.XrTitleAccountMovement.StylePriority.UseFont = False
        Me.XrTitleAccountMovement.StylePriority.UseTextAlignment = False
        Me.XrTitleAccountMovement.Text = "حركة الحسابات"
        Me.XrTitleAccountMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailAccountMovement
        '
        Me.DetailAccountMovement.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableAccountMovement})
        Me.DetailAccountMovement.HeightF = 24.0!
        Me.DetailAccountMovement.Name = "DetailAccountMovement"
        Me.DetailAccountMovement.StylePriority.UseTextAlignment = False
        Me.DetailAccountMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableAccountMovement
        '
        Me.XrTableAccountMovement.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableAccountMovement.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableAccountMovement.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableAccountMovement.Name = "XrTableAccountMovement"
        Me.XrTableAccountMovement.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowAccountMovement})
        Me.XrTableAccountMovement.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableAccountMovement.StylePriority.UseBorders = False
        Me.XrTableAccountMovement.StylePriority.UseFont = False
        Me.XrTableAccountMovement.StylePriority.UseTextAlignment = False
        Me.XrTableAccountMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowAccountMovement
        '
        Me.XrRowAccountMovement.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellAccountMovement0, Me.XrCellAccountMovement1, Me.XrCellAccountMovement2, Me.XrCellAccountMovement3, Me.XrCellAccountMovement4, Me.XrCellAccountMovement5, Me.XrCellAccountMovement6, Me.XrCellAccountMovement7, Me.XrCellAccountMovement8, Me.XrCellAccountMovement9})
        Me.XrRowAccountMovement.Name = "XrRowAccountMovement"
        Me.XrRowAccountMovement.StylePriority.UseTextAlignment = False
        Me.XrRowAccountMovement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowAccountMovement.Weight = 1.0R
        '
        'XrCellAccountMovement0
        '
        Me.XrCellAccountMovement0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellAccountMovement0.Multiline = True
        Me.XrCellAccountMovement0.Name = "XrCellAccountMovement0"
        Me.XrCellAccountMovement0.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement0.Weight = 1.0R
        '
        'XrCellAccountMovement1
        '
        Me.XrCellAccountMovement1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellAccountMovement1.Multiline = True
        Me.XrCellAccountMovement1.Name = "XrCellAccountMovement1"
        Me.XrCellAccountMovement1.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement1.Weight = 1.0R
        '
        'XrCellAccountMovement2
        '
        Me.XrCellAccountMovement2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellAccountMovement2.Multiline = True
        Me.XrCellAccountMovement2.Name = "XrCellAccountMovement2"
        Me.XrCellAccountMovement2.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement2.Weight = 1.0R
        '
        'XrCellAccountMovement3
        '
        Me.XrCellAccountMovement3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellAccountMovement3.Multiline = True
        Me.XrCellAccountMovement3.Name = "XrCellAccountMovement3"
        Me.XrCellAccountMovement3.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement3.Weight = 1.0R
        '
        'XrCellAccountMovement4
        '
        Me.XrCellAccountMovement4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellAccountMovement4.Multiline = True
        Me.XrCellAccountMovement4.Name = "XrCellAccountMovement4"
        Me.XrCellAccountMovement4.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement4.Weight = 1.0R
        '
        'XrCellAccountMovement5
        '
        Me.XrCellAccountMovement5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellAccountMovement5.Multiline = True
        Me.XrCellAccountMovement5.Name = "XrCellAccountMovement5"
        Me.XrCellAccountMovement5.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement5.Weight = 1.0R
        '
        'XrCellAccountMovement6
        '
        Me.XrCellAccountMovement6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellAccountMovement6.Multiline = True
        Me.XrCellAccountMovement6.Name = "XrCellAccountMovement6"
        Me.XrCellAccountMovement6.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement6.Weight = 1.0R
        '
        'XrCellAccountMovement7
        '
        Me.XrCellAccountMovement7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellAccountMovement7.Multiline = True
        Me.XrCellAccountMovement7.Name = "XrCellAccountMovement7"
        Me.XrCellAccountMovement7.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement7.Weight = 1.0R
        '
        'XrCellAccountMovement8
        '
        Me.XrCellAccountMovement8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C8]")})
        Me.XrCellAccountMovement8.Multiline = True
        Me.XrCellAccountMovement8.Name = "XrCellAccountMovement8"
        Me.XrCellAccountMovement8.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement8.Weight = 1.0R
        '
        'XrCellAccountMovement9
        '
        Me.XrCellAccountMovement9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C9]")})
        Me.XrCellAccountMovement9.Multiline = True
        Me.XrCellAccountMovement9.Name = "XrCellAccountMovement9"
        Me.XrCellAccountMovement9.StylePriority.UseTextAlignment = False
        Me.XrCellAccountMovement9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellAccountMovement9.Weight = 1.0R
        '
        'DetailReportJournalGroup
        '
        Me.DetailReportJournalGroup.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderJournalGroup, Me.DetailJournalGroup})
        Me.DetailReportJournalGroup.DataMember = "JournalGroup"
        Me.DetailReportJournalGroup.Level = 9
        Me.DetailReportJournalGroup.Name = "DetailReportJournalGroup"
        Me.DetailReportJournalGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderJournalGroup
        '
        Me.GroupHeaderJournalGroup.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleJournalGroup})
        Me.GroupHeaderJournalGroup.HeightF = 28.0!
        Me.GroupHeaderJournalGroup.Name = "GroupHeaderJournalGroup"
        Me.GroupHeaderJournalGroup.RepeatEveryPage = True
        Me.GroupHeaderJournalGroup.StylePriority.UseTextAlignment = False
        Me.GroupHeaderJournalGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleJournalGroup
        '
        Me.XrTitleJournalGroup.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleJournalGroup.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleJournalGroup.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleJournalGroup.Multiline = True
        Me.XrTitleJournalGroup.Name = "XrTitleJournalGroup"
        Me.XrTitleJournalGroup.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleJournalGroup.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleJournalGroup.StylePriority.UseBackColor = False
        Me.XrTitleJournalGroup.StylePriority.UseFont = False
        Me.XrTitleJournalGroup.StylePriority.UseTextAlignment = False
        Me.XrTitleJournalGroup.Text = "الحركة اليومية المجمعة"
        Me.XrTitleJournalGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailJournalGroup
        '
        Me.DetailJournalGroup.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableJournalGroup})
        Me.DetailJournalGroup.HeightF = 24.0!
        Me.DetailJournalGroup.Name = "DetailJournalGroup"
        Me.DetailJournalGroup.StylePriority.UseTextAlignment = False
        Me.DetailJournalGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableJournalGroup
        '
        Me.XrTableJournalGroup.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableJournalGroup.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableJournalGroup.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableJournalGroup.Name = "XrTableJournalGroup"
        Me.XrTableJournalGroup.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowJournalGroup})
        Me.XrTableJournalGroup.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableJournalGroup.StylePriority.UseBorders = False
        Me.XrTableJournalGroup.StylePriority.UseFont = False
        Me.XrTableJournalGroup.StylePriority.UseTextAlignment = False
        Me.XrTableJournalGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowJournalGroup
        '
        Me.XrRowJournalGroup.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellJournalGroup0, Me.XrCellJournalGroup1, Me.XrCellJournalGroup2, Me.XrCellJournalGroup3, Me.XrCellJournalGroup4, Me.XrCellJournalGroup5, Me.XrCellJournalGroup6, Me.XrCellJournalGroup7})
        Me.XrRowJournalGroup.Name = "XrRowJournalGroup"
        Me.XrRowJournalGroup.StylePriority.UseTextAlignment = False
        Me.XrRowJournalGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowJournalGroup.Weight = 1.0R
        '
        'XrCellJournalGroup0
        '
        Me.XrCellJournalGroup0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellJournalGroup0.Multiline = True
        Me.XrCellJournalGroup0.Name = "XrCellJournalGroup0"
        Me.XrCellJournalGroup0.StylePriority.UseTextAlignment = False
        Me.XrCellJournalGroup0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellJournalGroup0.Weight = 1.0R
        '
        'XrCellJournalGroup1
        '
        Me.XrCellJournalGroup1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellJournalGroup1.Multiline = True
        Me.XrCellJournalGroup1.Name = "XrCellJournalGroup1"
        Me.XrCellJournalGroup1.StylePriority.UseTextAlignment = False
        Me.XrCellJournalGroup1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellJournalGroup1.Weight = 1.0R
        '
        'XrCellJournalGroup2
        '
        Me.XrCellJournalGroup2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellJournalGroup2.Multiline = True
        Me.XrCellJournalGroup2.Name = "XrCellJournalGroup2"
        Me.XrCellJournalGroup2.StylePriority.UseTextAlignment = False
        Me.XrCellJournalGroup2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellJournalGroup2.Weight = 1.0R
        '
        'XrCellJournalGroup3
        '
        Me.XrCellJournalGroup3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellJournalGroup3.Multiline = True
        Me.XrCellJournalGroup3.Name = "XrCellJournalGroup3"
        Me.XrCellJournalGroup3.StylePriority.UseTextAlignment = False
        Me.XrCellJournalGroup3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellJournalGroup3.Weight = 1.0R
        '
        'XrCellJournalGroup4
        '
        Me.XrCellJournalGroup4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellJournalGroup4.Multiline = True
        Me.XrCellJournalGroup4.Name = "XrCellJournalGroup4"
        Me.XrCellJournalGroup4.StylePriority.UseTextAlignment = False
        Me.XrCellJournalGroup4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellJournalGroup4.Weight = 1.0R
        '
        'XrCellJournalGroup5
        '
        Me.XrCellJournalGroup5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellJournalGroup5.Multiline = True
        Me.XrCellJournalGroup5.Name = "XrCellJournalGroup5"
        Me.XrCellJournalGroup5.StylePriority.UseTextAlignment = False
        Me.XrCellJournalGroup5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellJournalGroup5.Weight = 1.0R
        '
        'XrCellJournalGroup6
        '
        Me.XrCellJournalGroup6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellJournalGroup6.Multiline = True
        Me.XrCellJournalGroup6.Name = "XrCellJournalGroup6"
        Me.XrCellJournalGroup6.StylePriority.UseTextAlignment = False
        Me.XrCellJournalGroup6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellJournalGroup6.Weight = 1.0R
        '
        'XrCellJournalGroup7
        '
        Me.XrCellJournalGroup7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellJournalGroup7.Multiline = True
        Me.XrCellJournalGroup7.Name = "XrCellJournalGroup7"
        Me.XrCellJournalGroup7.StylePriority.UseTextAlignment = False
        Me.XrCellJournalGroup7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellJournalGroup7.Weight = 1.0R
        '
        'DetailReportStockGroup
        '
        Me.DetailReportStockGroup.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderStockGroup, Me.DetailStockGroup})
        Me.DetailReportStockGroup.DataMember = "StockGroup"
        Me.DetailReportStockGroup.Level = 10
        Me.DetailReportStockGroup.Name = "DetailReportStockGroup"
        Me.DetailReportStockGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderStockGroup
        '
        Me.GroupHeaderStockGroup.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleStockGroup})
        Me.GroupHeaderStockGroup.HeightF = 28.0!
        Me.GroupHeaderStockGroup.Name = "GroupHeaderStockGroup"
        Me.GroupHeaderStockGroup.RepeatEveryPage = True
        Me.GroupHeaderStockGroup.StylePriority.UseTextAlignment = False
        Me.GroupHeaderStockGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleStockGroup
        '
        Me.XrTitleStockGroup.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleStockGroup.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleStockGroup.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleStockGroup.Multiline = True
        Me.XrTitleStockGroup.Name = "XrTitleStockGroup"
        Me.XrTitleStockGroup.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleStockGroup.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleStockGroup.StylePriority.UseBackColor = False
        Me.XrTitleStockGroup.StylePriority.UseFont = False
        Me.XrTitleStockGroup.StylePriority.UseTextAlignment = False
        Me.XrTitleStockGroup.Text = "حركة المخزون المجمعة"
        Me.XrTitleStockGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailStockGroup
        '
        Me.DetailStockGroup.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableStockGroup})
        Me.DetailStockGroup.HeightF = 24.0!
        Me.DetailStockGroup.Name = "DetailStockGroup"
        Me.DetailStockGroup.StylePriority.UseTextAlignment = False
        Me.DetailStockGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableStockGroup
        '
        Me.XrTableStockGroup.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableStockGroup.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableStockGroup.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableStockGroup.Name = "XrTableStockGroup"
        Me.XrTableStockGroup.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowStockGroup})
        Me.XrTableStockGroup.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableStockGroup.StylePriority.UseBorders = False
        Me.XrTableStockGroup.StylePriority.UseFont = False
        Me.XrTableStockGroup.StylePriority.UseTextAlignment = False
        Me.XrTableStockGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowStockGroup
        '
        Me.XrRowStockGroup.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellStockGroup0, Me.XrCellStockGroup1, Me.XrCellStockGroup2, Me.XrCellStockGroup3, Me.XrCellStockGroup4, Me.XrCellStockGroup5, Me.XrCellStockGroup6, Me.XrCellStockGroup7, Me.XrCellStockGroup8})
        Me.XrRowStockGroup.Name = "XrRowStockGroup"
        Me.XrRowStockGroup.StylePriority.UseTextAlignment = False
        Me.XrRowStockGroup.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowStockGroup.Weight = 1.0R
        '
        'XrCellStockGroup0
        '
        Me.XrCellStockGroup0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellStockGroup0.Multiline = True
        Me.XrCellStockGroup0.Name = "XrCellStockGroup0"
        Me.XrCellStockGroup0.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup0.Weight = 1.0R
        '
        'XrCellStockGroup1
        '
        Me.XrCellStockGroup1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellStockGroup1.Multiline = True
        Me.XrCellStockGroup1.Name = "XrCellStockGroup1"
        Me.XrCellStockGroup1.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup1.Weight = 1.0R
        '
        'XrCellStockGroup2
        '
        Me.XrCellStockGroup2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellStockGroup2.Multiline = True
        Me.XrCellStockGroup2.Name = "XrCellStockGroup2"
        Me.XrCellStockGroup2.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup2.Weight = 1.0R
        '
        'XrCellStockGroup3
        '
        Me.XrCellStockGroup3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellStockGroup3.Multiline = True
        Me.XrCellStockGroup3.Name = "XrCellStockGroup3"
        Me.XrCellStockGroup3.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup3.Weight = 1.0R
        '
        'XrCellStockGroup4
        '
        Me.XrCellStockGroup4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellStockGroup4.Multiline = True
        Me.XrCellStockGroup4.Name = "XrCellStockGroup4"
        Me.XrCellStockGroup4.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup4.Weight = 1.0R
        '
        'XrCellStockGroup5
        '
        Me.XrCellStockGroup5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellStockGroup5.Multiline = True
        Me.XrCellStockGroup5.Name = "XrCellStockGroup5"
        Me.XrCellStockGroup5.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup5.Weight = 1.0R
        '
        'XrCellStockGroup6
        '
        Me.XrCellStockGroup6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellStockGroup6.Multiline = True
        Me.XrCellStockGroup6.Name = "XrCellStockGroup6"
        Me.XrCellStockGroup6.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup6.Weight = 1.0R
        '
        'XrCellStockGroup7
        '
        Me.XrCellStockGroup7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellStockGroup7.Multiline = True
        Me.XrCellStockGroup7.Name = "XrCellStockGroup7"
        Me.XrCellStockGroup7.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup7.Weight = 1.0R
        '
        'XrCellStockGroup8
        '
        Me.XrCellStockGroup8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C8]")})
        Me.XrCellStockGroup8.Multiline = True
        Me.XrCellStockGroup8.Name = "XrCellStockGroup8"
        Me.XrCellStockGroup8.StylePriority.UseTextAlignment = False
        Me.XrCellStockGroup8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellStockGroup8.Weight = 1.0R
        '
        'DetailReportItemJard
        '
        Me.DetailReportItemJard.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderItemJard, Me.DetailItemJard})
        Me.DetailReportItemJard.DataMember = "ItemJard"
        Me.DetailReportItemJard.Level = 11
        Me.DetailReportItemJard.Name = "DetailReportItemJard"
        Me.DetailReportItemJard.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderItemJard
        '
        Me.GroupHeaderItemJard.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleItemJard})
        Me.GroupHeaderItemJard.HeightF = 28.0!
        Me.GroupHeaderItemJard.Name = "GroupHeaderItemJard"
        Me.GroupHeaderItemJard.RepeatEveryPage = True
        Me.GroupHeaderItemJard.StylePriority.UseTextAlignment = False
        Me.GroupHeaderItemJard.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleItemJard
        '
        Me.XrTitleItemJard.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleItemJard.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleItemJard.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleItemJard.Multiline = True
        Me.XrTitleItemJard.Name = "XrTitleItemJard"
        Me.XrTitleItemJard.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleItemJard.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleItemJard.StylePriority.UseBackColor = False
        Me.XrTitleItemJard.StylePriority.UseFont = False
        Me.XrTitleItemJard.StylePriority.UseTextAlignment = False
        Me.XrTitleItemJard.Text = "تسويات جردية"
        Me.XrTitleItemJard.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailItemJard
        '
        Me.DetailItemJard.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableItemJard})
        Me.DetailItemJard.HeightF = 24.0!
        Me.DetailItemJard.Name = "DetailItemJard"
        Me.DetailItemJard.StylePriority.UseTextAlignment = False
        Me.DetailItemJard.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableItemJard
        '
        Me.XrTableItemJard.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableItemJard.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableItemJard.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableItemJard.Name = "XrTableItemJard"
        Me.XrTableItemJard.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowItemJard})
        Me.XrTableItemJard.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableItemJard.StylePriority.UseBorders = False
        Me.XrTableItemJard.StylePriority.UseFont = False
        Me.XrTableItemJard.StylePriority.UseTextAlignment = False
        Me.XrTableItemJard.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowItemJard
        '
        Me.XrRowItemJard.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellItemJard0, Me.XrCellItemJard1, Me.XrCellItemJard2, Me.XrCellItemJard3, Me.XrCellItemJard4, Me.XrCellItemJard5, Me.XrCellItemJard6, Me.XrCellItemJard7, Me.XrCellItemJard8, Me.XrCellItemJard9, Me.XrCellItemJard10, Me.XrCellItemJard11})
        Me.XrRowItemJard.Name = "XrRowItemJard"
        Me.XrRowItemJard.StylePriority.UseTextAlignment = False
        Me.XrRowItemJard.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowItemJard.Weight = 1.0R
        '
        'XrCellItemJard0
        '
        Me.XrCellItemJard0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellItemJard0.Multiline = True
        Me.XrCellItemJard0.Name = "XrCellItemJard0"
        Me.XrCellItemJard0.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard0.Weight = 1.0R
        '
        'XrCellItemJard1
        '
        Me.XrCellItemJard1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellItemJard1.Multiline = True
        Me.XrCellItemJard1.Name = "XrCellItemJard1"
        Me.XrCellItemJard1.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard1.Weight = 1.0R
        '
        'XrCellItemJard2
        '
        Me.XrCellItemJard2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellItemJard2.Multiline = True
        Me.XrCellItemJard2.Name = "XrCellItemJard2"
        Me.XrCellItemJard2.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard2.Weight = 1.0R
        '
        'XrCellItemJard3
        '
        Me.XrCellItemJard3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellItemJard3.Multiline = True
        Me.XrCellItemJard3.Name = "XrCellItemJard3"
        Me.XrCellItemJard3.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard3.Weight = 1.0R
        '
        'XrCellItemJard4
        '
        Me.XrCellItemJard4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellItemJard4.Multiline = True
        Me.XrCellItemJard4.Name = "XrCellItemJard4"
        Me.XrCellItemJard4.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard4.Weight = 1.0R
        '
        'XrCellItemJard5
        '
        Me.XrCellItemJard5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellItemJard5.Multiline = True
        Me.XrCellItemJard5.Name = "XrCellItemJard5"
        Me.XrCellItemJard5.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard5.Weight = 1.0R
        '
        'XrCellItemJard6
        '
        Me.XrCellItemJard6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellItemJard6.Multiline = True
        Me.XrCellItemJard6.Name = "XrCellItemJard6"
        Me.XrCellItemJard6.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard6.Weight = 1.0R
        '
        'XrCellItemJard7
        '
        Me.XrCellItemJard7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellItemJard7.Multiline = True
        Me.XrCellItemJard7.Name = "XrCellItemJard7"
        Me.XrCellItemJard7.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard7.Weight = 1.0R
        '
        'XrCellItemJard8
        '
        Me.XrCellItemJard8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C8]")})
        Me.XrCellItemJard8.Multiline = True
        Me.XrCellItemJard8.Name = "XrCellItemJard8"
        Me.XrCellItemJard8.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard8.Weight = 1.0R
        '
        'XrCellItemJard9
        '
        Me.XrCellItemJard9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C9]")})
        Me.XrCellItemJard9.Multiline = True
        Me.XrCellItemJard9.Name = "XrCellItemJard9"
        Me.XrCellItemJard9.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard9.Weight = 1.0R
        '
        'XrCellItemJard10
        '
        Me.XrCellItemJard10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C10]")})
        Me.XrCellItemJard10.Multiline = True
        Me.XrCellItemJard10.Name = "XrCellItemJard10"
        Me.XrCellItemJard10.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard10.Weight = 1.0R
        '
        'XrCellItemJard11
        '
        Me.XrCellItemJard11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C11]")})
        Me.XrCellItemJard11.Multiline = True
        Me.XrCellItemJard11.Name = "XrCellItemJard11"
        Me.XrCellItemJard11.StylePriority.UseTextAlignment = False
        Me.XrCellItemJard11.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellItemJard11.Weight = 1.0R
        '
        'DetailReportFatoraItems
        '
        Me.DetailReportFatoraItems.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.GroupHeaderFatoraItems, Me.DetailFatoraItems})
        Me.DetailReportFatoraItems.DataMember = "FatoraItems"
        Me.DetailReportFatoraItems.Level = 12
        Me.DetailReportFatoraItems.Name = "DetailReportFatoraItems"
        Me.DetailReportFatoraItems.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'GroupHeaderFatoraItems
        '
        Me.GroupHeaderFatoraItems.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitleFatoraItems})
        Me.GroupHeaderFatoraItems.HeightF = 28.0!
        Me.GroupHeaderFatoraItems.Name = "GroupHeaderFatoraItems"
        Me.GroupHeaderFatoraItems.RepeatEveryPage = True
        Me.GroupHeaderFatoraItems.StylePriority.UseTextAlignment = False
        Me.GroupHeaderFatoraItems.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTitleFatoraItems
        '
        Me.XrTitleFatoraItems.BackColor = System.Drawing.Color.Gainsboro
        Me.XrTitleFatoraItems.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitleFatoraItems.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrTitleFatoraItems.Multiline = True
        Me.XrTitleFatoraItems.Name = "XrTitleFatoraItems"
        Me.XrTitleFatoraItems.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitleFatoraItems.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTitleFatoraItems.StylePriority.UseBackColor = False
        Me.XrTitleFatoraItems.StylePriority.UseFont = False
        Me.XrTitleFatoraItems.StylePriority.UseTextAlignment = False
        Me.XrTitleFatoraItems.Text = "حركة أصناف الفواتير"
        Me.XrTitleFatoraItems.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailFatoraItems
        '
        Me.DetailFatoraItems.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableFatoraItems})
        Me.DetailFatoraItems.HeightF = 24.0!
        Me.DetailFatoraItems.Name = "DetailFatoraItems"
        Me.DetailFatoraItems.StylePriority.UseTextAlignment = False
        Me.DetailFatoraItems.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrTableFatoraItems
        '
        Me.XrTableFatoraItems.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom Or DevExpress.XtraPrinting.BorderSide.Top
        Me.XrTableFatoraItems.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrTableFatoraItems.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTableFatoraItems.Name = "XrTableFatoraItems"
        Me.XrTableFatoraItems.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrRowFatoraItems})
        Me.XrTableFatoraItems.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrTableFatoraItems.StylePriority.UseBorders = False
        Me.XrTableFatoraItems.StylePriority.UseFont = False
        Me.XrTableFatoraItems.StylePriority.UseTextAlignment = False
        Me.XrTableFatoraItems.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrRowFatoraItems
        '
        Me.XrRowFatoraItems.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCellFatoraItems0, Me.XrCellFatoraItems1, Me.XrCellFatoraItems2, Me.XrCellFatoraItems3, Me.XrCellFatoraItems4, Me.XrCellFatoraItems5, Me.XrCellFatoraItems6, Me.XrCellFatoraItems7, Me.XrCellFatoraItems8})
        Me.XrRowFatoraItems.Name = "XrRowFatoraItems"
        Me.XrRowFatoraItems.StylePriority.UseTextAlignment = False
        Me.XrRowFatoraItems.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrRowFatoraItems.Weight = 1.0R
        '
        'XrCellFatoraItems0
        '
        Me.XrCellFatoraItems0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCellFatoraItems0.Multiline = True
        Me.XrCellFatoraItems0.Name = "XrCellFatoraItems0"
        Me.XrCellFatoraItems0.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems0.Weight = 1.0R
        '
        'XrCellFatoraItems1
        '
        Me.XrCellFatoraItems1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCellFatoraItems1.Multiline = True
        Me.XrCellFatoraItems1.Name = "XrCellFatoraItems1"
        Me.XrCellFatoraItems1.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems1.Weight = 1.0R
        '
        'XrCellFatoraItems2
        '
        Me.XrCellFatoraItems2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCellFatoraItems2.Multiline = True
        Me.XrCellFatoraItems2.Name = "XrCellFatoraItems2"
        Me.XrCellFatoraItems2.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems2.Weight = 1.0R
        '
        'XrCellFatoraItems3
        '
        Me.XrCellFatoraItems3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCellFatoraItems3.Multiline = True
        Me.XrCellFatoraItems3.Name = "XrCellFatoraItems3"
        Me.XrCellFatoraItems3.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems3.Weight = 1.0R
        '
        'XrCellFatoraItems4
        '
        Me.XrCellFatoraItems4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCellFatoraItems4.Multiline = True
        Me.XrCellFatoraItems4.Name = "XrCellFatoraItems4"
        Me.XrCellFatoraItems4.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems4.Weight = 1.0R
        '
        'XrCellFatoraItems5
        '
        Me.XrCellFatoraItems5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCellFatoraItems5.Multiline = True
        Me.XrCellFatoraItems5.Name = "XrCellFatoraItems5"
        Me.XrCellFatoraItems5.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems5.Weight = 1.0R
        '
        'XrCellFatoraItems6
        '
        Me.XrCellFatoraItems6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCellFatoraItems6.Multiline = True
        Me.XrCellFatoraItems6.Name = "XrCellFatoraItems6"
        Me.XrCellFatoraItems6.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems6.Weight = 1.0R
        '
        'XrCellFatoraItems7
        '
        Me.XrCellFatoraItems7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCellFatoraItems7.Multiline = True
        Me.XrCellFatoraItems7.Name = "XrCellFatoraItems7"
        Me.XrCellFatoraItems7.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems7.Weight = 1.0R
        '
        'XrCellFatoraItems8
        '
        Me.XrCellFatoraItems8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C8]")})
        Me.XrCellFatoraItems8.Multiline = True
        Me.XrCellFatoraItems8.Name = "XrCellFatoraItems8"
        Me.XrCellFatoraItems8.StylePriority.UseTextAlignment = False
        Me.XrCellFatoraItems8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCellFatoraItems8.Weight = 1.0R
        '
        'DetailBand1
        '
        Me.DetailBand1.HeightF = 0.0!
        Me.DetailBand1.Name = "DetailBand1"
        Me.DetailBand1.StylePriority.UseTextAlignment = False
        Me.DetailBand1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'RptShiftAllDetailsA4
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.DetailReportSummary, Me.DetailReportFatora, Me.DetailReportReceiptIn, Me.DetailReportReceiptOut, Me.DetailReportReceiptSettlement, Me.DetailReportSettlement, Me.DetailReportKhazena, Me.DetailReportBankMovement, Me.DetailReportAccountMovement, Me.DetailReportJournalGroup, Me.DetailReportStockGroup, Me.DetailReportItemJard, Me.DetailReportFatoraItems, Me.ReportFooter, Me.DetailBand1})
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 827
        Me.PageWidth = 1169
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        CType(Me.XrTableSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableFatora, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableReceiptIn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableReceiptOut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableReceiptSettlement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableSettlement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableKhazena, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableBankMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableAccountMovement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableJournalGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableStockGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableItemJard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTableFatoraItems, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
