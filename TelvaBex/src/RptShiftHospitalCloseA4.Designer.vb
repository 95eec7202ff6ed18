Partial Class RptShiftHospitalCloseA4
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the DevExpress Report Designer
    'It can be modified using the DevExpress Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.XrCashTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCloseNetCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoShiftNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseRowCash = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrLogo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrCloseTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCloseRowSettlement = New DevExpress.XtraReports.UI.XRTableRow()
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrCloseBankAjez = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrShiftInfoTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrSignSpace = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaptions = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCloseNetValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoKhazena = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.XrDataRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrCloseFatoraTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrShiftInfoValues = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseBankFaied = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrShiftInfoLabels = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCloseReceiptSettlement = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseRowReceipts = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrPrintedBy = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCloseRowBank = New DevExpress.XtraReports.UI.XRTableRow()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrCloseCashFaied = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSectionTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrInfoUser = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrDataTable = New DevExpress.XtraReports.UI.XRTable()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrFacilitySubtitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoClose = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseRowNet = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrFacilityAddress = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCashRowBank = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashRowCash = New DevExpress.XtraReports.UI.XRTableRow()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.XrCloseReceiptOut = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrFacilityName = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCloseFatoraByPay = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoBank = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoOpen = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrCashHeader = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCloseReceiptIn = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrCloseCashAjez = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrInfoCaption0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashHead0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashHead1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashHead2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashHead3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashHead4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashHead5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashHead6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashHead7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashCash0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashCash1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashCash2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashCash3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashCash4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashCash5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashCash6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashCash7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashBank0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashBank1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashBank2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashBank3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashBank4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashBank5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashBank6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCashBank7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCloseCap9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption4 = New DevExpress.XtraReports.UI.XRTableCell()
        CType(Me.XrShiftInfoTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrSignTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrDataTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrCloseTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrCashTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'XrCashTitle
        '
        Me.XrCashTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.XrCashTitle.CanGrow = False
        Me.XrCashTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashTitle.ForeColor = System.Drawing.Color.White
        Me.XrCashTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 174.0!)
        Me.XrCashTitle.Name = "XrCashTitle"
        Me.XrCashTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCashTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashTitle.SizeF = New System.Drawing.SizeF(767.0!, 22.0!)
        Me.XrCashTitle.StylePriority.UseBackColor = False
        Me.XrCashTitle.StylePriority.UseFont = False
        Me.XrCashTitle.StylePriority.UseForeColor = False
        Me.XrCashTitle.StylePriority.UseTextAlignment = False
        Me.XrCashTitle.Text = "ملخص الخزينة"
        Me.XrCashTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrCloseNetCaption
        '
        Me.XrCloseNetCaption.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseNetCaption.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseNetCaption.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseNetCaption.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseNetCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseNetCaption.Multiline = True
        Me.XrCloseNetCaption.Name = "XrCloseNetCaption"
        Me.XrCloseNetCaption.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseNetCaption.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseNetCaption.StylePriority.UseBackColor = False
        Me.XrCloseNetCaption.StylePriority.UseBorderColor = False
        Me.XrCloseNetCaption.StylePriority.UseBorders = False
        Me.XrCloseNetCaption.StylePriority.UseFont = False
        Me.XrCloseNetCaption.StylePriority.UseForeColor = False
        Me.XrCloseNetCaption.StylePriority.UseTextAlignment = False
        Me.XrCloseNetCaption.Text = "الصافي"
        Me.XrCloseNetCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseNetCaption.Weight = 1.6R
        '
        'XrInfoShiftNo
        '
        Me.XrInfoShiftNo.BackColor = System.Drawing.Color.White
        Me.XrInfoShiftNo.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoShiftNo.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoShiftNo.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoShiftNo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoShiftNo.Multiline = True
        Me.XrInfoShiftNo.Name = "XrInfoShiftNo"
        Me.XrInfoShiftNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoShiftNo.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoShiftNo.StylePriority.UseBackColor = False
        Me.XrInfoShiftNo.StylePriority.UseBorderColor = False
        Me.XrInfoShiftNo.StylePriority.UseBorders = False
        Me.XrInfoShiftNo.StylePriority.UseFont = False
        Me.XrInfoShiftNo.StylePriority.UseForeColor = False
        Me.XrInfoShiftNo.StylePriority.UseTextAlignment = False
        Me.XrInfoShiftNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoShiftNo.Weight = 1.0R
        '
        'XrCloseRowCash
        '
        Me.XrCloseRowCash.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCloseCap1, Me.XrCloseCashAjez, Me.XrCloseCap2, Me.XrCloseCashFaied})
        Me.XrCloseRowCash.Name = "XrCloseRowCash"
        Me.XrCloseRowCash.Weight = 27.0R
        '
        'XrLogo
        '
        Me.XrLogo.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLogo.Name = "XrLogo"
        Me.XrLogo.SizeF = New System.Drawing.SizeF(76.0!, 66.0!)
        Me.XrLogo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrLogo.Visible = False
        '
        'XrCloseTitle
        '
        Me.XrCloseTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.XrCloseTitle.CanGrow = False
        Me.XrCloseTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseTitle.ForeColor = System.Drawing.Color.White
        Me.XrCloseTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 8.0!)
        Me.XrCloseTitle.Name = "XrCloseTitle"
        Me.XrCloseTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrCloseTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseTitle.SizeF = New System.Drawing.SizeF(767.0!, 22.0!)
        Me.XrCloseTitle.StylePriority.UseBackColor = False
        Me.XrCloseTitle.StylePriority.UseFont = False
        Me.XrCloseTitle.StylePriority.UseForeColor = False
        Me.XrCloseTitle.StylePriority.UseTextAlignment = False
        Me.XrCloseTitle.Text = "ملخص الإقفال"
        Me.XrCloseTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrCloseRowSettlement
        '
        Me.XrCloseRowSettlement.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCloseCap8, Me.XrCloseReceiptSettlement, Me.XrCloseCap9, Me.XrCloseFatoraByPay})
        Me.XrCloseRowSettlement.Name = "XrCloseRowSettlement"
        Me.XrCloseRowSettlement.Weight = 27.0R
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrSectionTitle})
        Me.GroupHeader1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("SectionTitle", DevExpress.XtraReports.UI.XRColumnSortOrder.None)})
        Me.GroupHeader1.HeightF = 34.0!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatEveryPage = True
        '
        'XrCloseBankAjez
        '
        Me.XrCloseBankAjez.BackColor = System.Drawing.Color.White
        Me.XrCloseBankAjez.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseBankAjez.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseBankAjez.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseBankAjez.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseBankAjez.Multiline = True
        Me.XrCloseBankAjez.Name = "XrCloseBankAjez"
        Me.XrCloseBankAjez.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseBankAjez.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseBankAjez.StylePriority.UseBackColor = False
        Me.XrCloseBankAjez.StylePriority.UseBorderColor = False
        Me.XrCloseBankAjez.StylePriority.UseBorders = False
        Me.XrCloseBankAjez.StylePriority.UseFont = False
        Me.XrCloseBankAjez.StylePriority.UseForeColor = False
        Me.XrCloseBankAjez.StylePriority.UseTextAlignment = False
        Me.XrCloseBankAjez.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseBankAjez.Weight = 1.0R
        '
        'XrShiftInfoTable
        '
        Me.XrShiftInfoTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 114.0!)
        Me.XrShiftInfoTable.Name = "XrShiftInfoTable"
        Me.XrShiftInfoTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrShiftInfoLabels, Me.XrShiftInfoValues})
        Me.XrShiftInfoTable.SizeF = New System.Drawing.SizeF(767.0!, 50.0!)
        '
        'XrSignSpace
        '
        Me.XrSignSpace.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSignSpace0, Me.XrSignSpace1, Me.XrSignSpace2, Me.XrSignSpace3, Me.XrSignSpace4})
        Me.XrSignSpace.Name = "XrSignSpace"
        Me.XrSignSpace.Weight = 40.0R
        '
        'XrCell5
        '
        Me.XrCell5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCell5.Multiline = True
        Me.XrCell5.Name = "XrCell5"
        Me.XrCell5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell5.StylePriority.UseTextAlignment = False
        Me.XrCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell5.Weight = 1.0R
        '
        'XrSignCaptions
        '
        Me.XrSignCaptions.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSignCaption0, Me.XrSignCaption1, Me.XrSignCaption2, Me.XrSignCaption3, Me.XrSignCaption4})
        Me.XrSignCaptions.Name = "XrSignCaptions"
        Me.XrSignCaptions.Weight = 26.0R
        '
        'XrCloseNetValue
        '
        Me.XrCloseNetValue.BackColor = System.Drawing.Color.White
        Me.XrCloseNetValue.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseNetValue.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseNetValue.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseNetValue.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseNetValue.Multiline = True
        Me.XrCloseNetValue.Name = "XrCloseNetValue"
        Me.XrCloseNetValue.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseNetValue.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseNetValue.StylePriority.UseBackColor = False
        Me.XrCloseNetValue.StylePriority.UseBorderColor = False
        Me.XrCloseNetValue.StylePriority.UseBorders = False
        Me.XrCloseNetValue.StylePriority.UseFont = False
        Me.XrCloseNetValue.StylePriority.UseForeColor = False
        Me.XrCloseNetValue.StylePriority.UseTextAlignment = False
        Me.XrCloseNetValue.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseNetValue.Weight = 1.0R
        '
        'XrInfoKhazena
        '
        Me.XrInfoKhazena.BackColor = System.Drawing.Color.White
        Me.XrInfoKhazena.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoKhazena.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoKhazena.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoKhazena.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoKhazena.Multiline = True
        Me.XrInfoKhazena.Name = "XrInfoKhazena"
        Me.XrInfoKhazena.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoKhazena.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoKhazena.StylePriority.UseBackColor = False
        Me.XrInfoKhazena.StylePriority.UseBorderColor = False
        Me.XrInfoKhazena.StylePriority.UseBorders = False
        Me.XrInfoKhazena.StylePriority.UseFont = False
        Me.XrInfoKhazena.StylePriority.UseForeColor = False
        Me.XrInfoKhazena.StylePriority.UseTextAlignment = False
        Me.XrInfoKhazena.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoKhazena.Weight = 1.4R
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 30.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'XrDataRow
        '
        Me.XrDataRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell0, Me.XrCell1, Me.XrCell2, Me.XrCell3, Me.XrCell4, Me.XrCell5, Me.XrCell6, Me.XrCell7})
        Me.XrDataRow.Name = "XrDataRow"
        Me.XrDataRow.Weight = 1.0R
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLogo, Me.XrFacilityName, Me.XrFacilitySubtitle, Me.XrFacilityAddress, Me.XrTitle, Me.XrShiftInfoTable, Me.XrCashTitle, Me.XrCashTable})
        Me.ReportHeader.HeightF = 292.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrCloseFatoraTotal
        '
        Me.XrCloseFatoraTotal.BackColor = System.Drawing.Color.White
        Me.XrCloseFatoraTotal.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseFatoraTotal.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseFatoraTotal.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseFatoraTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseFatoraTotal.Multiline = True
        Me.XrCloseFatoraTotal.Name = "XrCloseFatoraTotal"
        Me.XrCloseFatoraTotal.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseFatoraTotal.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseFatoraTotal.StylePriority.UseBackColor = False
        Me.XrCloseFatoraTotal.StylePriority.UseBorderColor = False
        Me.XrCloseFatoraTotal.StylePriority.UseBorders = False
        Me.XrCloseFatoraTotal.StylePriority.UseFont = False
        Me.XrCloseFatoraTotal.StylePriority.UseForeColor = False
        Me.XrCloseFatoraTotal.StylePriority.UseTextAlignment = False
        Me.XrCloseFatoraTotal.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseFatoraTotal.Weight = 1.0R
        '
        'XrShiftInfoValues
        '
        Me.XrShiftInfoValues.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrInfoShiftNo, Me.XrInfoUser, Me.XrInfoKhazena, Me.XrInfoBank, Me.XrInfoOpen, Me.XrInfoClose})
        Me.XrShiftInfoValues.Name = "XrShiftInfoValues"
        Me.XrShiftInfoValues.Weight = 28.0R
        '
        'XrCell7
        '
        Me.XrCell7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCell7.Multiline = True
        Me.XrCell7.Name = "XrCell7"
        Me.XrCell7.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell7.StylePriority.UseTextAlignment = False
        Me.XrCell7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell7.Weight = 1.0R
        '
        'XrCloseBankFaied
        '
        Me.XrCloseBankFaied.BackColor = System.Drawing.Color.White
        Me.XrCloseBankFaied.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseBankFaied.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseBankFaied.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseBankFaied.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseBankFaied.Multiline = True
        Me.XrCloseBankFaied.Name = "XrCloseBankFaied"
        Me.XrCloseBankFaied.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseBankFaied.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseBankFaied.StylePriority.UseBackColor = False
        Me.XrCloseBankFaied.StylePriority.UseBorderColor = False
        Me.XrCloseBankFaied.StylePriority.UseBorders = False
        Me.XrCloseBankFaied.StylePriority.UseFont = False
        Me.XrCloseBankFaied.StylePriority.UseForeColor = False
        Me.XrCloseBankFaied.StylePriority.UseTextAlignment = False
        Me.XrCloseBankFaied.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseBankFaied.Weight = 1.0R
        '
        'XrShiftInfoLabels
        '
        Me.XrShiftInfoLabels.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrInfoCaption0, Me.XrInfoCaption1, Me.XrInfoCaption2, Me.XrInfoCaption3, Me.XrInfoCaption4, Me.XrInfoCaption5})
        Me.XrShiftInfoLabels.Name = "XrShiftInfoLabels"
        Me.XrShiftInfoLabels.Weight = 22.0R
        '
        'XrCloseReceiptSettlement
        '
        Me.XrCloseReceiptSettlement.BackColor = System.Drawing.Color.White
        Me.XrCloseReceiptSettlement.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseReceiptSettlement.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseReceiptSettlement.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseReceiptSettlement.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseReceiptSettlement.Multiline = True
        Me.XrCloseReceiptSettlement.Name = "XrCloseReceiptSettlement"
        Me.XrCloseReceiptSettlement.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseReceiptSettlement.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseReceiptSettlement.StylePriority.UseBackColor = False
        Me.XrCloseReceiptSettlement.StylePriority.UseBorderColor = False
        Me.XrCloseReceiptSettlement.StylePriority.UseBorders = False
        Me.XrCloseReceiptSettlement.StylePriority.UseFont = False
        Me.XrCloseReceiptSettlement.StylePriority.UseForeColor = False
        Me.XrCloseReceiptSettlement.StylePriority.UseTextAlignment = False
        Me.XrCloseReceiptSettlement.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseReceiptSettlement.Weight = 1.0R
        '
        'XrCloseRowReceipts
        '
        Me.XrCloseRowReceipts.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCloseCap6, Me.XrCloseReceiptIn, Me.XrCloseCap7, Me.XrCloseReceiptOut})
        Me.XrCloseRowReceipts.Name = "XrCloseRowReceipts"
        Me.XrCloseRowReceipts.Weight = 27.0R
        '
        'XrPrintedBy
        '
        Me.XrPrintedBy.CanGrow = False
        Me.XrPrintedBy.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.XrPrintedBy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(85, Byte), Integer), CType(CType(98, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.XrPrintedBy.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 256.0!)
        Me.XrPrintedBy.Name = "XrPrintedBy"
        Me.XrPrintedBy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPrintedBy.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrPrintedBy.SizeF = New System.Drawing.SizeF(767.0!, 16.0!)
        Me.XrPrintedBy.StylePriority.UseFont = False
        Me.XrPrintedBy.StylePriority.UseForeColor = False
        Me.XrPrintedBy.StylePriority.UseTextAlignment = False
        Me.XrPrintedBy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrCloseRowBank
        '
        Me.XrCloseRowBank.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCloseCap3, Me.XrCloseBankAjez, Me.XrCloseCap4, Me.XrCloseBankFaied})
        Me.XrCloseRowBank.Name = "XrCloseRowBank"
        Me.XrCloseRowBank.Weight = 27.0R
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrDataTable})
        Me.Detail.HeightF = 26.0!
        Me.Detail.Name = "Detail"
        '
        'XrCloseCashFaied
        '
        Me.XrCloseCashFaied.BackColor = System.Drawing.Color.White
        Me.XrCloseCashFaied.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCashFaied.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCashFaied.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseCashFaied.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCashFaied.Multiline = True
        Me.XrCloseCashFaied.Name = "XrCloseCashFaied"
        Me.XrCloseCashFaied.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCashFaied.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCashFaied.StylePriority.UseBackColor = False
        Me.XrCloseCashFaied.StylePriority.UseBorderColor = False
        Me.XrCloseCashFaied.StylePriority.UseBorders = False
        Me.XrCloseCashFaied.StylePriority.UseFont = False
        Me.XrCloseCashFaied.StylePriority.UseForeColor = False
        Me.XrCloseCashFaied.StylePriority.UseTextAlignment = False
        Me.XrCloseCashFaied.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCashFaied.Weight = 1.0R
        '
        'XrCell3
        '
        Me.XrCell3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCell3.Multiline = True
        Me.XrCell3.Name = "XrCell3"
        Me.XrCell3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell3.StylePriority.UseTextAlignment = False
        Me.XrCell3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell3.Weight = 1.0R
        '
        'XrSectionTitle
        '
        Me.XrSectionTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSectionTitle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.XrSectionTitle.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.XrSectionTitle.BorderWidth = 1.0!
        Me.XrSectionTitle.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SectionTitle]")})
        Me.XrSectionTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSectionTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSectionTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 6.0!)
        Me.XrSectionTitle.Name = "XrSectionTitle"
        Me.XrSectionTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.XrSectionTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSectionTitle.SizeF = New System.Drawing.SizeF(767.0!, 24.0!)
        Me.XrSectionTitle.StylePriority.UseBackColor = False
        Me.XrSectionTitle.StylePriority.UseFont = False
        Me.XrSectionTitle.StylePriority.UseTextAlignment = False
        Me.XrSectionTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrCell4
        '
        Me.XrCell4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCell4.Multiline = True
        Me.XrCell4.Name = "XrCell4"
        Me.XrCell4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell4.StylePriority.UseTextAlignment = False
        Me.XrCell4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell4.Weight = 1.0R
        '
        'XrSignTable
        '
        Me.XrSignTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 180.0!)
        Me.XrSignTable.Name = "XrSignTable"
        Me.XrSignTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrSignSpace, Me.XrSignCaptions})
        Me.XrSignTable.SizeF = New System.Drawing.SizeF(767.0!, 66.0!)
        '
        'XrInfoUser
        '
        Me.XrInfoUser.BackColor = System.Drawing.Color.White
        Me.XrInfoUser.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoUser.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoUser.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoUser.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoUser.Multiline = True
        Me.XrInfoUser.Name = "XrInfoUser"
        Me.XrInfoUser.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoUser.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoUser.StylePriority.UseBackColor = False
        Me.XrInfoUser.StylePriority.UseBorderColor = False
        Me.XrInfoUser.StylePriority.UseBorders = False
        Me.XrInfoUser.StylePriority.UseFont = False
        Me.XrInfoUser.StylePriority.UseForeColor = False
        Me.XrInfoUser.StylePriority.UseTextAlignment = False
        Me.XrInfoUser.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoUser.Weight = 1.3R
        '
        'XrDataTable
        '
        Me.XrDataTable.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrDataTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrDataTable.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!)
        Me.XrDataTable.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrDataTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrDataTable.Name = "XrDataTable"
        Me.XrDataTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrDataRow})
        Me.XrDataTable.SizeF = New System.Drawing.SizeF(767.0!, 26.0!)
        Me.XrDataTable.StylePriority.UseBorders = False
        Me.XrDataTable.StylePriority.UseFont = False
        Me.XrDataTable.StylePriority.UseTextAlignment = False
        Me.XrDataTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrCloseTitle, Me.XrCloseTable, Me.XrSignTable, Me.XrPrintedBy})
        Me.ReportFooter.HeightF = 282.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrFacilitySubtitle
        '
        Me.XrFacilitySubtitle.CanGrow = False
        Me.XrFacilitySubtitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrFacilitySubtitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrFacilitySubtitle.LocationFloat = New DevExpress.Utils.PointFloat(84.0!, 28.0!)
        Me.XrFacilitySubtitle.Name = "XrFacilitySubtitle"
        Me.XrFacilitySubtitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFacilitySubtitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrFacilitySubtitle.SizeF = New System.Drawing.SizeF(683.0!, 18.0!)
        Me.XrFacilitySubtitle.StylePriority.UseFont = False
        Me.XrFacilitySubtitle.StylePriority.UseForeColor = False
        Me.XrFacilitySubtitle.StylePriority.UseTextAlignment = False
        Me.XrFacilitySubtitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrCell1
        '
        Me.XrCell1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCell1.Multiline = True
        Me.XrCell1.Name = "XrCell1"
        Me.XrCell1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell1.StylePriority.UseTextAlignment = False
        Me.XrCell1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell1.Weight = 1.0R
        '
        'XrInfoClose
        '
        Me.XrInfoClose.BackColor = System.Drawing.Color.White
        Me.XrInfoClose.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoClose.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoClose.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoClose.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoClose.Multiline = True
        Me.XrInfoClose.Name = "XrInfoClose"
        Me.XrInfoClose.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoClose.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoClose.StylePriority.UseBackColor = False
        Me.XrInfoClose.StylePriority.UseBorderColor = False
        Me.XrInfoClose.StylePriority.UseBorders = False
        Me.XrInfoClose.StylePriority.UseFont = False
        Me.XrInfoClose.StylePriority.UseForeColor = False
        Me.XrInfoClose.StylePriority.UseTextAlignment = False
        Me.XrInfoClose.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoClose.Weight = 1.5R
        '
        'XrCloseRowNet
        '
        Me.XrCloseRowNet.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCloseNetCaption, Me.XrCloseNetValue, Me.XrCloseCap5, Me.XrCloseFatoraTotal})
        Me.XrCloseRowNet.Name = "XrCloseRowNet"
        Me.XrCloseRowNet.Weight = 27.0R
        '
        'XrFacilityAddress
        '
        Me.XrFacilityAddress.CanGrow = False
        Me.XrFacilityAddress.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!)
        Me.XrFacilityAddress.ForeColor = System.Drawing.Color.FromArgb(CType(CType(85, Byte), Integer), CType(CType(98, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.XrFacilityAddress.LocationFloat = New DevExpress.Utils.PointFloat(84.0!, 46.0!)
        Me.XrFacilityAddress.Name = "XrFacilityAddress"
        Me.XrFacilityAddress.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFacilityAddress.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrFacilityAddress.SizeF = New System.Drawing.SizeF(683.0!, 16.0!)
        Me.XrFacilityAddress.StylePriority.UseFont = False
        Me.XrFacilityAddress.StylePriority.UseForeColor = False
        Me.XrFacilityAddress.StylePriority.UseTextAlignment = False
        Me.XrFacilityAddress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrCashRowBank
        '
        Me.XrCashRowBank.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCashBank0, Me.XrCashBank1, Me.XrCashBank2, Me.XrCashBank3, Me.XrCashBank4, Me.XrCashBank5, Me.XrCashBank6, Me.XrCashBank7})
        Me.XrCashRowBank.Name = "XrCashRowBank"
        Me.XrCashRowBank.Weight = 27.0R
        '
        'XrCell2
        '
        Me.XrCell2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCell2.Multiline = True
        Me.XrCell2.Name = "XrCell2"
        Me.XrCell2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell2.StylePriority.UseTextAlignment = False
        Me.XrCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell2.Weight = 1.0R
        '
        'XrCashRowCash
        '
        Me.XrCashRowCash.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCashCash0, Me.XrCashCash1, Me.XrCashCash2, Me.XrCashCash3, Me.XrCashCash4, Me.XrCashCash5, Me.XrCashCash6, Me.XrCashCash7})
        Me.XrCashRowCash.Name = "XrCashRowCash"
        Me.XrCashRowCash.Weight = 27.0R
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 30.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'XrCloseReceiptOut
        '
        Me.XrCloseReceiptOut.BackColor = System.Drawing.Color.White
        Me.XrCloseReceiptOut.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseReceiptOut.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseReceiptOut.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseReceiptOut.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseReceiptOut.Multiline = True
        Me.XrCloseReceiptOut.Name = "XrCloseReceiptOut"
        Me.XrCloseReceiptOut.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseReceiptOut.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseReceiptOut.StylePriority.UseBackColor = False
        Me.XrCloseReceiptOut.StylePriority.UseBorderColor = False
        Me.XrCloseReceiptOut.StylePriority.UseBorders = False
        Me.XrCloseReceiptOut.StylePriority.UseFont = False
        Me.XrCloseReceiptOut.StylePriority.UseForeColor = False
        Me.XrCloseReceiptOut.StylePriority.UseTextAlignment = False
        Me.XrCloseReceiptOut.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseReceiptOut.Weight = 1.0R
        '
        'XrFacilityName
        '
        Me.XrFacilityName.CanGrow = False
        Me.XrFacilityName.Font = New DevExpress.Drawing.DXFont("Tahoma", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFacilityName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrFacilityName.LocationFloat = New DevExpress.Utils.PointFloat(84.0!, 0.0!)
        Me.XrFacilityName.Name = "XrFacilityName"
        Me.XrFacilityName.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFacilityName.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrFacilityName.SizeF = New System.Drawing.SizeF(683.0!, 28.0!)
        Me.XrFacilityName.StylePriority.UseFont = False
        Me.XrFacilityName.StylePriority.UseForeColor = False
        Me.XrFacilityName.StylePriority.UseTextAlignment = False
        Me.XrFacilityName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrCloseFatoraByPay
        '
        Me.XrCloseFatoraByPay.BackColor = System.Drawing.Color.White
        Me.XrCloseFatoraByPay.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseFatoraByPay.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseFatoraByPay.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseFatoraByPay.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseFatoraByPay.Multiline = True
        Me.XrCloseFatoraByPay.Name = "XrCloseFatoraByPay"
        Me.XrCloseFatoraByPay.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseFatoraByPay.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseFatoraByPay.StylePriority.UseBackColor = False
        Me.XrCloseFatoraByPay.StylePriority.UseBorderColor = False
        Me.XrCloseFatoraByPay.StylePriority.UseBorders = False
        Me.XrCloseFatoraByPay.StylePriority.UseFont = False
        Me.XrCloseFatoraByPay.StylePriority.UseForeColor = False
        Me.XrCloseFatoraByPay.StylePriority.UseTextAlignment = False
        Me.XrCloseFatoraByPay.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseFatoraByPay.Weight = 1.0R
        '
        'XrInfoBank
        '
        Me.XrInfoBank.BackColor = System.Drawing.Color.White
        Me.XrInfoBank.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoBank.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoBank.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoBank.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoBank.Multiline = True
        Me.XrInfoBank.Name = "XrInfoBank"
        Me.XrInfoBank.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoBank.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoBank.StylePriority.UseBackColor = False
        Me.XrInfoBank.StylePriority.UseBorderColor = False
        Me.XrInfoBank.StylePriority.UseBorders = False
        Me.XrInfoBank.StylePriority.UseFont = False
        Me.XrInfoBank.StylePriority.UseForeColor = False
        Me.XrInfoBank.StylePriority.UseTextAlignment = False
        Me.XrInfoBank.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoBank.Weight = 1.4R
        '
        'XrCell0
        '
        Me.XrCell0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCell0.Multiline = True
        Me.XrCell0.Name = "XrCell0"
        Me.XrCell0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell0.StylePriority.UseTextAlignment = False
        Me.XrCell0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell0.Weight = 1.6R
        '
        'XrCell6
        '
        Me.XrCell6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCell6.Multiline = True
        Me.XrCell6.Name = "XrCell6"
        Me.XrCell6.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell6.StylePriority.UseTextAlignment = False
        Me.XrCell6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell6.Weight = 1.0R
        '
        'XrInfoOpen
        '
        Me.XrInfoOpen.BackColor = System.Drawing.Color.White
        Me.XrInfoOpen.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoOpen.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoOpen.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoOpen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoOpen.Multiline = True
        Me.XrInfoOpen.Name = "XrInfoOpen"
        Me.XrInfoOpen.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoOpen.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoOpen.StylePriority.UseBackColor = False
        Me.XrInfoOpen.StylePriority.UseBorderColor = False
        Me.XrInfoOpen.StylePriority.UseBorders = False
        Me.XrInfoOpen.StylePriority.UseFont = False
        Me.XrInfoOpen.StylePriority.UseForeColor = False
        Me.XrInfoOpen.StylePriority.UseTextAlignment = False
        Me.XrInfoOpen.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoOpen.Weight = 1.5R
        '
        'XrTitle
        '
        Me.XrTitle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.XrTitle.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.XrTitle.BorderWidth = 2.0!
        Me.XrTitle.CanGrow = False
        Me.XrTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 74.0!)
        Me.XrTitle.Name = "XrTitle"
        Me.XrTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrTitle.SizeF = New System.Drawing.SizeF(767.0!, 32.0!)
        Me.XrTitle.StylePriority.UseFont = False
        Me.XrTitle.StylePriority.UseForeColor = False
        Me.XrTitle.StylePriority.UseTextAlignment = False
        Me.XrTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrCashHeader
        '
        Me.XrCashHeader.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCashHead0, Me.XrCashHead1, Me.XrCashHead2, Me.XrCashHead3, Me.XrCashHead4, Me.XrCashHead5, Me.XrCashHead6, Me.XrCashHead7})
        Me.XrCashHeader.Name = "XrCashHeader"
        Me.XrCashHeader.Weight = 24.0R
        '
        'XrCloseReceiptIn
        '
        Me.XrCloseReceiptIn.BackColor = System.Drawing.Color.White
        Me.XrCloseReceiptIn.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseReceiptIn.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseReceiptIn.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseReceiptIn.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseReceiptIn.Multiline = True
        Me.XrCloseReceiptIn.Name = "XrCloseReceiptIn"
        Me.XrCloseReceiptIn.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseReceiptIn.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseReceiptIn.StylePriority.UseBackColor = False
        Me.XrCloseReceiptIn.StylePriority.UseBorderColor = False
        Me.XrCloseReceiptIn.StylePriority.UseBorders = False
        Me.XrCloseReceiptIn.StylePriority.UseFont = False
        Me.XrCloseReceiptIn.StylePriority.UseForeColor = False
        Me.XrCloseReceiptIn.StylePriority.UseTextAlignment = False
        Me.XrCloseReceiptIn.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseReceiptIn.Weight = 1.0R
        '
        'XrCloseTable
        '
        Me.XrCloseTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 30.0!)
        Me.XrCloseTable.Name = "XrCloseTable"
        Me.XrCloseTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrCloseRowCash, Me.XrCloseRowBank, Me.XrCloseRowNet, Me.XrCloseRowReceipts, Me.XrCloseRowSettlement})
        Me.XrCloseTable.SizeF = New System.Drawing.SizeF(767.0!, 135.0!)
        '
        'XrCloseCashAjez
        '
        Me.XrCloseCashAjez.BackColor = System.Drawing.Color.White
        Me.XrCloseCashAjez.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCashAjez.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCashAjez.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCloseCashAjez.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCashAjez.Multiline = True
        Me.XrCloseCashAjez.Name = "XrCloseCashAjez"
        Me.XrCloseCashAjez.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCashAjez.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCashAjez.StylePriority.UseBackColor = False
        Me.XrCloseCashAjez.StylePriority.UseBorderColor = False
        Me.XrCloseCashAjez.StylePriority.UseBorders = False
        Me.XrCloseCashAjez.StylePriority.UseFont = False
        Me.XrCloseCashAjez.StylePriority.UseForeColor = False
        Me.XrCloseCashAjez.StylePriority.UseTextAlignment = False
        Me.XrCloseCashAjez.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCashAjez.Weight = 1.0R
        '
        'XrCashTable
        '
        Me.XrCashTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 196.0!)
        Me.XrCashTable.Name = "XrCashTable"
        Me.XrCashTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrCashHeader, Me.XrCashRowCash, Me.XrCashRowBank})
        Me.XrCashTable.SizeF = New System.Drawing.SizeF(767.0!, 78.0!)
        '
        'XrInfoCaption0
        '
        Me.XrInfoCaption0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption0.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption0.Multiline = True
        Me.XrInfoCaption0.Name = "XrInfoCaption0"
        Me.XrInfoCaption0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption0.StylePriority.UseBackColor = False
        Me.XrInfoCaption0.StylePriority.UseBorderColor = False
        Me.XrInfoCaption0.StylePriority.UseBorders = False
        Me.XrInfoCaption0.StylePriority.UseFont = False
        Me.XrInfoCaption0.StylePriority.UseForeColor = False
        Me.XrInfoCaption0.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption0.Text = "رقم الوردية"
        Me.XrInfoCaption0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption0.Weight = 1.0R
        '
        'XrInfoCaption1
        '
        Me.XrInfoCaption1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption1.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption1.Multiline = True
        Me.XrInfoCaption1.Name = "XrInfoCaption1"
        Me.XrInfoCaption1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption1.StylePriority.UseBackColor = False
        Me.XrInfoCaption1.StylePriority.UseBorderColor = False
        Me.XrInfoCaption1.StylePriority.UseBorders = False
        Me.XrInfoCaption1.StylePriority.UseFont = False
        Me.XrInfoCaption1.StylePriority.UseForeColor = False
        Me.XrInfoCaption1.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption1.Text = "المستخدم"
        Me.XrInfoCaption1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption1.Weight = 1.3R
        '
        'XrInfoCaption2
        '
        Me.XrInfoCaption2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption2.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption2.Multiline = True
        Me.XrInfoCaption2.Name = "XrInfoCaption2"
        Me.XrInfoCaption2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption2.StylePriority.UseBackColor = False
        Me.XrInfoCaption2.StylePriority.UseBorderColor = False
        Me.XrInfoCaption2.StylePriority.UseBorders = False
        Me.XrInfoCaption2.StylePriority.UseFont = False
        Me.XrInfoCaption2.StylePriority.UseForeColor = False
        Me.XrInfoCaption2.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption2.Text = "الخزينة"
        Me.XrInfoCaption2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption2.Weight = 1.4R
        '
        'XrInfoCaption3
        '
        Me.XrInfoCaption3.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption3.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption3.Multiline = True
        Me.XrInfoCaption3.Name = "XrInfoCaption3"
        Me.XrInfoCaption3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption3.StylePriority.UseBackColor = False
        Me.XrInfoCaption3.StylePriority.UseBorderColor = False
        Me.XrInfoCaption3.StylePriority.UseBorders = False
        Me.XrInfoCaption3.StylePriority.UseFont = False
        Me.XrInfoCaption3.StylePriority.UseForeColor = False
        Me.XrInfoCaption3.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption3.Text = "المصرف / البطاقة"
        Me.XrInfoCaption3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption3.Weight = 1.4R
        '
        'XrInfoCaption4
        '
        Me.XrInfoCaption4.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption4.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption4.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption4.Multiline = True
        Me.XrInfoCaption4.Name = "XrInfoCaption4"
        Me.XrInfoCaption4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption4.StylePriority.UseBackColor = False
        Me.XrInfoCaption4.StylePriority.UseBorderColor = False
        Me.XrInfoCaption4.StylePriority.UseBorders = False
        Me.XrInfoCaption4.StylePriority.UseFont = False
        Me.XrInfoCaption4.StylePriority.UseForeColor = False
        Me.XrInfoCaption4.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption4.Text = "فتح الوردية"
        Me.XrInfoCaption4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption4.Weight = 1.5R
        '
        'XrInfoCaption5
        '
        Me.XrInfoCaption5.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption5.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption5.Multiline = True
        Me.XrInfoCaption5.Name = "XrInfoCaption5"
        Me.XrInfoCaption5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption5.StylePriority.UseBackColor = False
        Me.XrInfoCaption5.StylePriority.UseBorderColor = False
        Me.XrInfoCaption5.StylePriority.UseBorders = False
        Me.XrInfoCaption5.StylePriority.UseFont = False
        Me.XrInfoCaption5.StylePriority.UseForeColor = False
        Me.XrInfoCaption5.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption5.Text = "إقفال الوردية"
        Me.XrInfoCaption5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption5.Weight = 1.5R
        '
        'XrCashHead0
        '
        Me.XrCashHead0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCashHead0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashHead0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashHead0.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashHead0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashHead0.Multiline = True
        Me.XrCashHead0.Name = "XrCashHead0"
        Me.XrCashHead0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashHead0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashHead0.StylePriority.UseBackColor = False
        Me.XrCashHead0.StylePriority.UseBorderColor = False
        Me.XrCashHead0.StylePriority.UseBorders = False
        Me.XrCashHead0.StylePriority.UseFont = False
        Me.XrCashHead0.StylePriority.UseForeColor = False
        Me.XrCashHead0.StylePriority.UseTextAlignment = False
        Me.XrCashHead0.Text = "الحساب"
        Me.XrCashHead0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashHead0.Weight = 1.6R
        '
        'XrCashHead1
        '
        Me.XrCashHead1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCashHead1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashHead1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashHead1.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashHead1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashHead1.Multiline = True
        Me.XrCashHead1.Name = "XrCashHead1"
        Me.XrCashHead1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashHead1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashHead1.StylePriority.UseBackColor = False
        Me.XrCashHead1.StylePriority.UseBorderColor = False
        Me.XrCashHead1.StylePriority.UseBorders = False
        Me.XrCashHead1.StylePriority.UseFont = False
        Me.XrCashHead1.StylePriority.UseForeColor = False
        Me.XrCashHead1.StylePriority.UseTextAlignment = False
        Me.XrCashHead1.Text = "افتتاحي"
        Me.XrCashHead1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashHead1.Weight = 1.0R
        '
        'XrCashHead2
        '
        Me.XrCashHead2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCashHead2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashHead2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashHead2.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashHead2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashHead2.Multiline = True
        Me.XrCashHead2.Name = "XrCashHead2"
        Me.XrCashHead2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashHead2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashHead2.StylePriority.UseBackColor = False
        Me.XrCashHead2.StylePriority.UseBorderColor = False
        Me.XrCashHead2.StylePriority.UseBorders = False
        Me.XrCashHead2.StylePriority.UseFont = False
        Me.XrCashHead2.StylePriority.UseForeColor = False
        Me.XrCashHead2.StylePriority.UseTextAlignment = False
        Me.XrCashHead2.Text = "وارد"
        Me.XrCashHead2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashHead2.Weight = 1.0R
        '
        'XrCashHead3
        '
        Me.XrCashHead3.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCashHead3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashHead3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashHead3.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashHead3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashHead3.Multiline = True
        Me.XrCashHead3.Name = "XrCashHead3"
        Me.XrCashHead3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashHead3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashHead3.StylePriority.UseBackColor = False
        Me.XrCashHead3.StylePriority.UseBorderColor = False
        Me.XrCashHead3.StylePriority.UseBorders = False
        Me.XrCashHead3.StylePriority.UseFont = False
        Me.XrCashHead3.StylePriority.UseForeColor = False
        Me.XrCashHead3.StylePriority.UseTextAlignment = False
        Me.XrCashHead3.Text = "صادر"
        Me.XrCashHead3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashHead3.Weight = 1.0R
        '
        'XrCashHead4
        '
        Me.XrCashHead4.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCashHead4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashHead4.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashHead4.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashHead4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashHead4.Multiline = True
        Me.XrCashHead4.Name = "XrCashHead4"
        Me.XrCashHead4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashHead4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashHead4.StylePriority.UseBackColor = False
        Me.XrCashHead4.StylePriority.UseBorderColor = False
        Me.XrCashHead4.StylePriority.UseBorders = False
        Me.XrCashHead4.StylePriority.UseFont = False
        Me.XrCashHead4.StylePriority.UseForeColor = False
        Me.XrCashHead4.StylePriority.UseTextAlignment = False
        Me.XrCashHead4.Text = "دفتري"
        Me.XrCashHead4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashHead4.Weight = 1.0R
        '
        'XrCashHead5
        '
        Me.XrCashHead5.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCashHead5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashHead5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashHead5.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashHead5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashHead5.Multiline = True
        Me.XrCashHead5.Name = "XrCashHead5"
        Me.XrCashHead5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashHead5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashHead5.StylePriority.UseBackColor = False
        Me.XrCashHead5.StylePriority.UseBorderColor = False
        Me.XrCashHead5.StylePriority.UseBorders = False
        Me.XrCashHead5.StylePriority.UseFont = False
        Me.XrCashHead5.StylePriority.UseForeColor = False
        Me.XrCashHead5.StylePriority.UseTextAlignment = False
        Me.XrCashHead5.Text = "فعلي"
        Me.XrCashHead5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashHead5.Weight = 1.0R
        '
        'XrCashHead6
        '
        Me.XrCashHead6.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCashHead6.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashHead6.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashHead6.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashHead6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashHead6.Multiline = True
        Me.XrCashHead6.Name = "XrCashHead6"
        Me.XrCashHead6.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashHead6.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashHead6.StylePriority.UseBackColor = False
        Me.XrCashHead6.StylePriority.UseBorderColor = False
        Me.XrCashHead6.StylePriority.UseBorders = False
        Me.XrCashHead6.StylePriority.UseFont = False
        Me.XrCashHead6.StylePriority.UseForeColor = False
        Me.XrCashHead6.StylePriority.UseTextAlignment = False
        Me.XrCashHead6.Text = "الفرق"
        Me.XrCashHead6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashHead6.Weight = 1.0R
        '
        'XrCashHead7
        '
        Me.XrCashHead7.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCashHead7.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashHead7.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashHead7.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashHead7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashHead7.Multiline = True
        Me.XrCashHead7.Name = "XrCashHead7"
        Me.XrCashHead7.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashHead7.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashHead7.StylePriority.UseBackColor = False
        Me.XrCashHead7.StylePriority.UseBorderColor = False
        Me.XrCashHead7.StylePriority.UseBorders = False
        Me.XrCashHead7.StylePriority.UseFont = False
        Me.XrCashHead7.StylePriority.UseForeColor = False
        Me.XrCashHead7.StylePriority.UseTextAlignment = False
        Me.XrCashHead7.Text = "الباقي بعد التسوية"
        Me.XrCashHead7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashHead7.Weight = 1.0R
        '
        'XrCashCash0
        '
        Me.XrCashCash0.BackColor = System.Drawing.Color.White
        Me.XrCashCash0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashCash0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashCash0.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashCash0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashCash0.Multiline = True
        Me.XrCashCash0.Name = "XrCashCash0"
        Me.XrCashCash0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashCash0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashCash0.StylePriority.UseBackColor = False
        Me.XrCashCash0.StylePriority.UseBorderColor = False
        Me.XrCashCash0.StylePriority.UseBorders = False
        Me.XrCashCash0.StylePriority.UseFont = False
        Me.XrCashCash0.StylePriority.UseForeColor = False
        Me.XrCashCash0.StylePriority.UseTextAlignment = False
        Me.XrCashCash0.Text = "الخزينة"
        Me.XrCashCash0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashCash0.Weight = 1.6R
        '
        'XrCashCash1
        '
        Me.XrCashCash1.BackColor = System.Drawing.Color.White
        Me.XrCashCash1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashCash1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashCash1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashCash1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashCash1.Multiline = True
        Me.XrCashCash1.Name = "XrCashCash1"
        Me.XrCashCash1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashCash1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashCash1.StylePriority.UseBackColor = False
        Me.XrCashCash1.StylePriority.UseBorderColor = False
        Me.XrCashCash1.StylePriority.UseBorders = False
        Me.XrCashCash1.StylePriority.UseFont = False
        Me.XrCashCash1.StylePriority.UseForeColor = False
        Me.XrCashCash1.StylePriority.UseTextAlignment = False
        Me.XrCashCash1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashCash1.Weight = 1.0R
        '
        'XrCashCash2
        '
        Me.XrCashCash2.BackColor = System.Drawing.Color.White
        Me.XrCashCash2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashCash2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashCash2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashCash2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashCash2.Multiline = True
        Me.XrCashCash2.Name = "XrCashCash2"
        Me.XrCashCash2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashCash2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashCash2.StylePriority.UseBackColor = False
        Me.XrCashCash2.StylePriority.UseBorderColor = False
        Me.XrCashCash2.StylePriority.UseBorders = False
        Me.XrCashCash2.StylePriority.UseFont = False
        Me.XrCashCash2.StylePriority.UseForeColor = False
        Me.XrCashCash2.StylePriority.UseTextAlignment = False
        Me.XrCashCash2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashCash2.Weight = 1.0R
        '
        'XrCashCash3
        '
        Me.XrCashCash3.BackColor = System.Drawing.Color.White
        Me.XrCashCash3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashCash3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashCash3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashCash3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashCash3.Multiline = True
        Me.XrCashCash3.Name = "XrCashCash3"
        Me.XrCashCash3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashCash3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashCash3.StylePriority.UseBackColor = False
        Me.XrCashCash3.StylePriority.UseBorderColor = False
        Me.XrCashCash3.StylePriority.UseBorders = False
        Me.XrCashCash3.StylePriority.UseFont = False
        Me.XrCashCash3.StylePriority.UseForeColor = False
        Me.XrCashCash3.StylePriority.UseTextAlignment = False
        Me.XrCashCash3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashCash3.Weight = 1.0R
        '
        'XrCashCash4
        '
        Me.XrCashCash4.BackColor = System.Drawing.Color.White
        Me.XrCashCash4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashCash4.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashCash4.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashCash4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashCash4.Multiline = True
        Me.XrCashCash4.Name = "XrCashCash4"
        Me.XrCashCash4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashCash4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashCash4.StylePriority.UseBackColor = False
        Me.XrCashCash4.StylePriority.UseBorderColor = False
        Me.XrCashCash4.StylePriority.UseBorders = False
        Me.XrCashCash4.StylePriority.UseFont = False
        Me.XrCashCash4.StylePriority.UseForeColor = False
        Me.XrCashCash4.StylePriority.UseTextAlignment = False
        Me.XrCashCash4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashCash4.Weight = 1.0R
        '
        'XrCashCash5
        '
        Me.XrCashCash5.BackColor = System.Drawing.Color.White
        Me.XrCashCash5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashCash5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashCash5.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashCash5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashCash5.Multiline = True
        Me.XrCashCash5.Name = "XrCashCash5"
        Me.XrCashCash5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashCash5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashCash5.StylePriority.UseBackColor = False
        Me.XrCashCash5.StylePriority.UseBorderColor = False
        Me.XrCashCash5.StylePriority.UseBorders = False
        Me.XrCashCash5.StylePriority.UseFont = False
        Me.XrCashCash5.StylePriority.UseForeColor = False
        Me.XrCashCash5.StylePriority.UseTextAlignment = False
        Me.XrCashCash5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashCash5.Weight = 1.0R
        '
        'XrCashCash6
        '
        Me.XrCashCash6.BackColor = System.Drawing.Color.White
        Me.XrCashCash6.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashCash6.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashCash6.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashCash6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashCash6.Multiline = True
        Me.XrCashCash6.Name = "XrCashCash6"
        Me.XrCashCash6.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashCash6.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashCash6.StylePriority.UseBackColor = False
        Me.XrCashCash6.StylePriority.UseBorderColor = False
        Me.XrCashCash6.StylePriority.UseBorders = False
        Me.XrCashCash6.StylePriority.UseFont = False
        Me.XrCashCash6.StylePriority.UseForeColor = False
        Me.XrCashCash6.StylePriority.UseTextAlignment = False
        Me.XrCashCash6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashCash6.Weight = 1.0R
        '
        'XrCashCash7
        '
        Me.XrCashCash7.BackColor = System.Drawing.Color.White
        Me.XrCashCash7.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashCash7.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashCash7.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashCash7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashCash7.Multiline = True
        Me.XrCashCash7.Name = "XrCashCash7"
        Me.XrCashCash7.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashCash7.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashCash7.StylePriority.UseBackColor = False
        Me.XrCashCash7.StylePriority.UseBorderColor = False
        Me.XrCashCash7.StylePriority.UseBorders = False
        Me.XrCashCash7.StylePriority.UseFont = False
        Me.XrCashCash7.StylePriority.UseForeColor = False
        Me.XrCashCash7.StylePriority.UseTextAlignment = False
        Me.XrCashCash7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashCash7.Weight = 1.0R
        '
        'XrCashBank0
        '
        Me.XrCashBank0.BackColor = System.Drawing.Color.White
        Me.XrCashBank0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashBank0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashBank0.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCashBank0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashBank0.Multiline = True
        Me.XrCashBank0.Name = "XrCashBank0"
        Me.XrCashBank0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashBank0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashBank0.StylePriority.UseBackColor = False
        Me.XrCashBank0.StylePriority.UseBorderColor = False
        Me.XrCashBank0.StylePriority.UseBorders = False
        Me.XrCashBank0.StylePriority.UseFont = False
        Me.XrCashBank0.StylePriority.UseForeColor = False
        Me.XrCashBank0.StylePriority.UseTextAlignment = False
        Me.XrCashBank0.Text = "المصرف / البطاقة"
        Me.XrCashBank0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashBank0.Weight = 1.6R
        '
        'XrCashBank1
        '
        Me.XrCashBank1.BackColor = System.Drawing.Color.White
        Me.XrCashBank1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashBank1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashBank1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashBank1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashBank1.Multiline = True
        Me.XrCashBank1.Name = "XrCashBank1"
        Me.XrCashBank1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashBank1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashBank1.StylePriority.UseBackColor = False
        Me.XrCashBank1.StylePriority.UseBorderColor = False
        Me.XrCashBank1.StylePriority.UseBorders = False
        Me.XrCashBank1.StylePriority.UseFont = False
        Me.XrCashBank1.StylePriority.UseForeColor = False
        Me.XrCashBank1.StylePriority.UseTextAlignment = False
        Me.XrCashBank1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashBank1.Weight = 1.0R
        '
        'XrCashBank2
        '
        Me.XrCashBank2.BackColor = System.Drawing.Color.White
        Me.XrCashBank2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashBank2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashBank2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashBank2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashBank2.Multiline = True
        Me.XrCashBank2.Name = "XrCashBank2"
        Me.XrCashBank2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashBank2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashBank2.StylePriority.UseBackColor = False
        Me.XrCashBank2.StylePriority.UseBorderColor = False
        Me.XrCashBank2.StylePriority.UseBorders = False
        Me.XrCashBank2.StylePriority.UseFont = False
        Me.XrCashBank2.StylePriority.UseForeColor = False
        Me.XrCashBank2.StylePriority.UseTextAlignment = False
        Me.XrCashBank2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashBank2.Weight = 1.0R
        '
        'XrCashBank3
        '
        Me.XrCashBank3.BackColor = System.Drawing.Color.White
        Me.XrCashBank3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashBank3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashBank3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashBank3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashBank3.Multiline = True
        Me.XrCashBank3.Name = "XrCashBank3"
        Me.XrCashBank3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashBank3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashBank3.StylePriority.UseBackColor = False
        Me.XrCashBank3.StylePriority.UseBorderColor = False
        Me.XrCashBank3.StylePriority.UseBorders = False
        Me.XrCashBank3.StylePriority.UseFont = False
        Me.XrCashBank3.StylePriority.UseForeColor = False
        Me.XrCashBank3.StylePriority.UseTextAlignment = False
        Me.XrCashBank3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashBank3.Weight = 1.0R
        '
        'XrCashBank4
        '
        Me.XrCashBank4.BackColor = System.Drawing.Color.White
        Me.XrCashBank4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashBank4.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashBank4.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashBank4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashBank4.Multiline = True
        Me.XrCashBank4.Name = "XrCashBank4"
        Me.XrCashBank4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashBank4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashBank4.StylePriority.UseBackColor = False
        Me.XrCashBank4.StylePriority.UseBorderColor = False
        Me.XrCashBank4.StylePriority.UseBorders = False
        Me.XrCashBank4.StylePriority.UseFont = False
        Me.XrCashBank4.StylePriority.UseForeColor = False
        Me.XrCashBank4.StylePriority.UseTextAlignment = False
        Me.XrCashBank4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashBank4.Weight = 1.0R
        '
        'XrCashBank5
        '
        Me.XrCashBank5.BackColor = System.Drawing.Color.White
        Me.XrCashBank5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashBank5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashBank5.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashBank5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashBank5.Multiline = True
        Me.XrCashBank5.Name = "XrCashBank5"
        Me.XrCashBank5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashBank5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashBank5.StylePriority.UseBackColor = False
        Me.XrCashBank5.StylePriority.UseBorderColor = False
        Me.XrCashBank5.StylePriority.UseBorders = False
        Me.XrCashBank5.StylePriority.UseFont = False
        Me.XrCashBank5.StylePriority.UseForeColor = False
        Me.XrCashBank5.StylePriority.UseTextAlignment = False
        Me.XrCashBank5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashBank5.Weight = 1.0R
        '
        'XrCashBank6
        '
        Me.XrCashBank6.BackColor = System.Drawing.Color.White
        Me.XrCashBank6.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashBank6.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashBank6.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashBank6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashBank6.Multiline = True
        Me.XrCashBank6.Name = "XrCashBank6"
        Me.XrCashBank6.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashBank6.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashBank6.StylePriority.UseBackColor = False
        Me.XrCashBank6.StylePriority.UseBorderColor = False
        Me.XrCashBank6.StylePriority.UseBorders = False
        Me.XrCashBank6.StylePriority.UseFont = False
        Me.XrCashBank6.StylePriority.UseForeColor = False
        Me.XrCashBank6.StylePriority.UseTextAlignment = False
        Me.XrCashBank6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashBank6.Weight = 1.0R
        '
        'XrCashBank7
        '
        Me.XrCashBank7.BackColor = System.Drawing.Color.White
        Me.XrCashBank7.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCashBank7.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCashBank7.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrCashBank7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCashBank7.Multiline = True
        Me.XrCashBank7.Name = "XrCashBank7"
        Me.XrCashBank7.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCashBank7.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCashBank7.StylePriority.UseBackColor = False
        Me.XrCashBank7.StylePriority.UseBorderColor = False
        Me.XrCashBank7.StylePriority.UseBorders = False
        Me.XrCashBank7.StylePriority.UseFont = False
        Me.XrCashBank7.StylePriority.UseForeColor = False
        Me.XrCashBank7.StylePriority.UseTextAlignment = False
        Me.XrCashBank7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCashBank7.Weight = 1.0R
        '
        'XrCloseCap1
        '
        Me.XrCloseCap1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap1.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap1.Multiline = True
        Me.XrCloseCap1.Name = "XrCloseCap1"
        Me.XrCloseCap1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap1.StylePriority.UseBackColor = False
        Me.XrCloseCap1.StylePriority.UseBorderColor = False
        Me.XrCloseCap1.StylePriority.UseBorders = False
        Me.XrCloseCap1.StylePriority.UseFont = False
        Me.XrCloseCap1.StylePriority.UseForeColor = False
        Me.XrCloseCap1.StylePriority.UseTextAlignment = False
        Me.XrCloseCap1.Text = "عجز الخزينة"
        Me.XrCloseCap1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap1.Weight = 1.6R
        '
        'XrCloseCap2
        '
        Me.XrCloseCap2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap2.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap2.Multiline = True
        Me.XrCloseCap2.Name = "XrCloseCap2"
        Me.XrCloseCap2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap2.StylePriority.UseBackColor = False
        Me.XrCloseCap2.StylePriority.UseBorderColor = False
        Me.XrCloseCap2.StylePriority.UseBorders = False
        Me.XrCloseCap2.StylePriority.UseFont = False
        Me.XrCloseCap2.StylePriority.UseForeColor = False
        Me.XrCloseCap2.StylePriority.UseTextAlignment = False
        Me.XrCloseCap2.Text = "زيادة الخزينة"
        Me.XrCloseCap2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap2.Weight = 1.6R
        '
        'XrCloseCap3
        '
        Me.XrCloseCap3.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap3.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap3.Multiline = True
        Me.XrCloseCap3.Name = "XrCloseCap3"
        Me.XrCloseCap3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap3.StylePriority.UseBackColor = False
        Me.XrCloseCap3.StylePriority.UseBorderColor = False
        Me.XrCloseCap3.StylePriority.UseBorders = False
        Me.XrCloseCap3.StylePriority.UseFont = False
        Me.XrCloseCap3.StylePriority.UseForeColor = False
        Me.XrCloseCap3.StylePriority.UseTextAlignment = False
        Me.XrCloseCap3.Text = "عجز المصرف / البطاقة"
        Me.XrCloseCap3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap3.Weight = 1.6R
        '
        'XrCloseCap4
        '
        Me.XrCloseCap4.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap4.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap4.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap4.Multiline = True
        Me.XrCloseCap4.Name = "XrCloseCap4"
        Me.XrCloseCap4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap4.StylePriority.UseBackColor = False
        Me.XrCloseCap4.StylePriority.UseBorderColor = False
        Me.XrCloseCap4.StylePriority.UseBorders = False
        Me.XrCloseCap4.StylePriority.UseFont = False
        Me.XrCloseCap4.StylePriority.UseForeColor = False
        Me.XrCloseCap4.StylePriority.UseTextAlignment = False
        Me.XrCloseCap4.Text = "زيادة المصرف / البطاقة"
        Me.XrCloseCap4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap4.Weight = 1.6R
        '
        'XrCloseCap5
        '
        Me.XrCloseCap5.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap5.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap5.Multiline = True
        Me.XrCloseCap5.Name = "XrCloseCap5"
        Me.XrCloseCap5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap5.StylePriority.UseBackColor = False
        Me.XrCloseCap5.StylePriority.UseBorderColor = False
        Me.XrCloseCap5.StylePriority.UseBorders = False
        Me.XrCloseCap5.StylePriority.UseFont = False
        Me.XrCloseCap5.StylePriority.UseForeColor = False
        Me.XrCloseCap5.StylePriority.UseTextAlignment = False
        Me.XrCloseCap5.Text = "إجمالي الفواتير"
        Me.XrCloseCap5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap5.Weight = 1.6R
        '
        'XrCloseCap6
        '
        Me.XrCloseCap6.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap6.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap6.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap6.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap6.Multiline = True
        Me.XrCloseCap6.Name = "XrCloseCap6"
        Me.XrCloseCap6.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap6.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap6.StylePriority.UseBackColor = False
        Me.XrCloseCap6.StylePriority.UseBorderColor = False
        Me.XrCloseCap6.StylePriority.UseBorders = False
        Me.XrCloseCap6.StylePriority.UseFont = False
        Me.XrCloseCap6.StylePriority.UseForeColor = False
        Me.XrCloseCap6.StylePriority.UseTextAlignment = False
        Me.XrCloseCap6.Text = "إيصالات قبض"
        Me.XrCloseCap6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap6.Weight = 1.6R
        '
        'XrCloseCap7
        '
        Me.XrCloseCap7.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap7.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap7.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap7.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap7.Multiline = True
        Me.XrCloseCap7.Name = "XrCloseCap7"
        Me.XrCloseCap7.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap7.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap7.StylePriority.UseBackColor = False
        Me.XrCloseCap7.StylePriority.UseBorderColor = False
        Me.XrCloseCap7.StylePriority.UseBorders = False
        Me.XrCloseCap7.StylePriority.UseFont = False
        Me.XrCloseCap7.StylePriority.UseForeColor = False
        Me.XrCloseCap7.StylePriority.UseTextAlignment = False
        Me.XrCloseCap7.Text = "إيصالات دفع"
        Me.XrCloseCap7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap7.Weight = 1.6R
        '
        'XrCloseCap8
        '
        Me.XrCloseCap8.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap8.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap8.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap8.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap8.Multiline = True
        Me.XrCloseCap8.Name = "XrCloseCap8"
        Me.XrCloseCap8.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap8.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap8.StylePriority.UseBackColor = False
        Me.XrCloseCap8.StylePriority.UseBorderColor = False
        Me.XrCloseCap8.StylePriority.UseBorders = False
        Me.XrCloseCap8.StylePriority.UseFont = False
        Me.XrCloseCap8.StylePriority.UseForeColor = False
        Me.XrCloseCap8.StylePriority.UseTextAlignment = False
        Me.XrCloseCap8.Text = "إيصالات تسوية"
        Me.XrCloseCap8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap8.Weight = 1.6R
        '
        'XrCloseCap9
        '
        Me.XrCloseCap9.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrCloseCap9.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrCloseCap9.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrCloseCap9.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCloseCap9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrCloseCap9.Multiline = True
        Me.XrCloseCap9.Name = "XrCloseCap9"
        Me.XrCloseCap9.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCloseCap9.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrCloseCap9.StylePriority.UseBackColor = False
        Me.XrCloseCap9.StylePriority.UseBorderColor = False
        Me.XrCloseCap9.StylePriority.UseBorders = False
        Me.XrCloseCap9.StylePriority.UseFont = False
        Me.XrCloseCap9.StylePriority.UseForeColor = False
        Me.XrCloseCap9.StylePriority.UseTextAlignment = False
        Me.XrCloseCap9.Text = "فواتير نقدي / مصرف / آجل"
        Me.XrCloseCap9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCloseCap9.Weight = 1.6R
        '
        'XrSignSpace0
        '
        Me.XrSignSpace0.BackColor = System.Drawing.Color.White
        Me.XrSignSpace0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace0.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace0.Multiline = True
        Me.XrSignSpace0.Name = "XrSignSpace0"
        Me.XrSignSpace0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace0.StylePriority.UseBackColor = False
        Me.XrSignSpace0.StylePriority.UseBorderColor = False
        Me.XrSignSpace0.StylePriority.UseBorders = False
        Me.XrSignSpace0.StylePriority.UseFont = False
        Me.XrSignSpace0.StylePriority.UseForeColor = False
        Me.XrSignSpace0.StylePriority.UseTextAlignment = False
        Me.XrSignSpace0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace0.Weight = 1.0R
        '
        'XrSignSpace1
        '
        Me.XrSignSpace1.BackColor = System.Drawing.Color.White
        Me.XrSignSpace1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace1.Multiline = True
        Me.XrSignSpace1.Name = "XrSignSpace1"
        Me.XrSignSpace1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace1.StylePriority.UseBackColor = False
        Me.XrSignSpace1.StylePriority.UseBorderColor = False
        Me.XrSignSpace1.StylePriority.UseBorders = False
        Me.XrSignSpace1.StylePriority.UseFont = False
        Me.XrSignSpace1.StylePriority.UseForeColor = False
        Me.XrSignSpace1.StylePriority.UseTextAlignment = False
        Me.XrSignSpace1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace1.Weight = 0.2R
        '
        'XrSignSpace2
        '
        Me.XrSignSpace2.BackColor = System.Drawing.Color.White
        Me.XrSignSpace2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace2.Multiline = True
        Me.XrSignSpace2.Name = "XrSignSpace2"
        Me.XrSignSpace2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace2.StylePriority.UseBackColor = False
        Me.XrSignSpace2.StylePriority.UseBorderColor = False
        Me.XrSignSpace2.StylePriority.UseBorders = False
        Me.XrSignSpace2.StylePriority.UseFont = False
        Me.XrSignSpace2.StylePriority.UseForeColor = False
        Me.XrSignSpace2.StylePriority.UseTextAlignment = False
        Me.XrSignSpace2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace2.Weight = 1.0R
        '
        'XrSignSpace3
        '
        Me.XrSignSpace3.BackColor = System.Drawing.Color.White
        Me.XrSignSpace3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace3.Multiline = True
        Me.XrSignSpace3.Name = "XrSignSpace3"
        Me.XrSignSpace3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace3.StylePriority.UseBackColor = False
        Me.XrSignSpace3.StylePriority.UseBorderColor = False
        Me.XrSignSpace3.StylePriority.UseBorders = False
        Me.XrSignSpace3.StylePriority.UseFont = False
        Me.XrSignSpace3.StylePriority.UseForeColor = False
        Me.XrSignSpace3.StylePriority.UseTextAlignment = False
        Me.XrSignSpace3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace3.Weight = 0.2R
        '
        'XrSignSpace4
        '
        Me.XrSignSpace4.BackColor = System.Drawing.Color.White
        Me.XrSignSpace4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace4.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace4.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace4.Multiline = True
        Me.XrSignSpace4.Name = "XrSignSpace4"
        Me.XrSignSpace4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace4.StylePriority.UseBackColor = False
        Me.XrSignSpace4.StylePriority.UseBorderColor = False
        Me.XrSignSpace4.StylePriority.UseBorders = False
        Me.XrSignSpace4.StylePriority.UseFont = False
        Me.XrSignSpace4.StylePriority.UseForeColor = False
        Me.XrSignSpace4.StylePriority.UseTextAlignment = False
        Me.XrSignSpace4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace4.Weight = 1.0R
        '
        'XrSignCaption0
        '
        Me.XrSignCaption0.BackColor = System.Drawing.Color.White
        Me.XrSignCaption0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption0.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.XrSignCaption0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption0.Multiline = True
        Me.XrSignCaption0.Name = "XrSignCaption0"
        Me.XrSignCaption0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption0.StylePriority.UseBackColor = False
        Me.XrSignCaption0.StylePriority.UseBorderColor = False
        Me.XrSignCaption0.StylePriority.UseBorders = False
        Me.XrSignCaption0.StylePriority.UseFont = False
        Me.XrSignCaption0.StylePriority.UseForeColor = False
        Me.XrSignCaption0.StylePriority.UseTextAlignment = False
        Me.XrSignCaption0.Text = "موظف الوردية"
        Me.XrSignCaption0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption0.Weight = 1.0R
        '
        'XrSignCaption1
        '
        Me.XrSignCaption1.BackColor = System.Drawing.Color.White
        Me.XrSignCaption1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignCaption1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption1.Multiline = True
        Me.XrSignCaption1.Name = "XrSignCaption1"
        Me.XrSignCaption1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption1.StylePriority.UseBackColor = False
        Me.XrSignCaption1.StylePriority.UseBorderColor = False
        Me.XrSignCaption1.StylePriority.UseBorders = False
        Me.XrSignCaption1.StylePriority.UseFont = False
        Me.XrSignCaption1.StylePriority.UseForeColor = False
        Me.XrSignCaption1.StylePriority.UseTextAlignment = False
        Me.XrSignCaption1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption1.Weight = 0.2R
        '
        'XrSignCaption2
        '
        Me.XrSignCaption2.BackColor = System.Drawing.Color.White
        Me.XrSignCaption2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption2.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.XrSignCaption2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption2.Multiline = True
        Me.XrSignCaption2.Name = "XrSignCaption2"
        Me.XrSignCaption2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption2.StylePriority.UseBackColor = False
        Me.XrSignCaption2.StylePriority.UseBorderColor = False
        Me.XrSignCaption2.StylePriority.UseBorders = False
        Me.XrSignCaption2.StylePriority.UseFont = False
        Me.XrSignCaption2.StylePriority.UseForeColor = False
        Me.XrSignCaption2.StylePriority.UseTextAlignment = False
        Me.XrSignCaption2.Text = "المراقب"
        Me.XrSignCaption2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption2.Weight = 1.0R
        '
        'XrSignCaption3
        '
        Me.XrSignCaption3.BackColor = System.Drawing.Color.White
        Me.XrSignCaption3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignCaption3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption3.Multiline = True
        Me.XrSignCaption3.Name = "XrSignCaption3"
        Me.XrSignCaption3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption3.StylePriority.UseBackColor = False
        Me.XrSignCaption3.StylePriority.UseBorderColor = False
        Me.XrSignCaption3.StylePriority.UseBorders = False
        Me.XrSignCaption3.StylePriority.UseFont = False
        Me.XrSignCaption3.StylePriority.UseForeColor = False
        Me.XrSignCaption3.StylePriority.UseTextAlignment = False
        Me.XrSignCaption3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption3.Weight = 0.2R
        '
        'XrSignCaption4
        '
        Me.XrSignCaption4.BackColor = System.Drawing.Color.White
        Me.XrSignCaption4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption4.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.XrSignCaption4.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption4.Multiline = True
        Me.XrSignCaption4.Name = "XrSignCaption4"
        Me.XrSignCaption4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption4.StylePriority.UseBackColor = False
        Me.XrSignCaption4.StylePriority.UseBorderColor = False
        Me.XrSignCaption4.StylePriority.UseBorders = False
        Me.XrSignCaption4.StylePriority.UseFont = False
        Me.XrSignCaption4.StylePriority.UseForeColor = False
        Me.XrSignCaption4.StylePriority.UseTextAlignment = False
        Me.XrSignCaption4.Text = "الإدارة"
        Me.XrSignCaption4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption4.Weight = 1.0R
        '
        'RptShiftHospitalCloseA4
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.GroupHeader1, Me.Detail, Me.ReportFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(30.0!, 30.0!, 30.0!, 30.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        CType(Me.XrShiftInfoTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrSignTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrDataTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrCloseTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrCashTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
