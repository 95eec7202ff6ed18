' Builds a right-to-left voucher printout on top of the inherited RptEsal layout. It rearranges
' the inherited header and footer controls and adds a repeating column-title band. Each data row
' prints account, amount, direction, cost center and note. The footer prints totals, net amount,
' wording, note, state, QR code and signatures. All of these come from parameters the caller fills
' in. Any row with a negative Amount turns red.
Imports DevExpress.XtraReports.UI
''' <summary>
''' Rows with IsHeaderRow true are filtered out. RequestParameters is False, so the caller must set
''' every parameter before printing.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class RptFinancialVoucher
    Inherits RptEsal

    ''' <summary>
    ''' Holds the inherited page-info control and XrLabel3, and is the last band added.
    ''' </summary>
    Friend WithEvents VoucherPageFooter As DevExpress.XtraReports.UI.PageFooterBand

    ''' <summary>
    ''' Runs after the RptEsal constructor, so the inherited controls that InitializeComponent moves
    ''' must already exist by then.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        VoucherPageFooter = New PageFooterBand()
        ColumnHeader = New GroupHeaderBand()
        ColumnTitles = New XRTable()
        TitleRow = New XRTableRow()
        VoucherRows = New XRTable()
        DataRow = New XRTableRow()
        VoucherTitle = New XRLabel()
        VoucherDate = New XRLabel()
        VoucherAccount = New XRLabel()
        VoucherCurrency = New XRLabel()
        VoucherTotals = New XRLabel()
        OutgoingSummary = New XRLabel()
        NetSummary = New XRLabel()
        NegativeAmountRule = New FormattingRule()
        NegativeOutgoingRule = New FormattingRule()
        VoucherWords = New XRLabel()
        VoucherNote = New XRLabel()
        VoucherState = New XRLabel()
        ReceiverSignature = New XRLabel()
        PreparedSignature = New XRLabel()
        CurrencyCaption = New DevExpress.XtraReports.Parameters.Parameter()
        TotalOutgoing = New DevExpress.XtraReports.Parameters.Parameter()
        TotalIncoming = New DevExpress.XtraReports.Parameters.Parameter()
        StateCaption = New DevExpress.XtraReports.Parameters.Parameter()
        NetAmount = New DevExpress.XtraReports.Parameters.Parameter()
        TitleNote = New XRTableCell()
        ValueNote = New XRTableCell()
        TitleCost = New XRTableCell()
        ValueCost = New XRTableCell()
        TitleDirection = New XRTableCell()
        ValueDirection = New XRTableCell()
        TitleAmount = New XRTableCell()
        ValueAmount = New XRTableCell()
        TitleAccount = New XRTableCell()
        ValueAccount = New XRTableCell()
        CType(ColumnTitles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(VoucherRows, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        ' 
        ' RptFinancialVoucher
        ' 
        Name = "RptFinancialVoucher"
        DisplayName = "سند مالي"
        RequestParameters = False
        RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        FilterString = "[IsHeaderRow] = False"
        Bands.Clear()
        Bands.AddRange(New Band() {TopMargin, BottomMargin, ReportHeader, Detail, ReportFooter, VoucherPageFooter})
        ReportHeader.Controls.Clear()
        ReportHeader.Controls.AddRange(New XRControl() {XrLabelNo, XrLabel1, XrLabel4, XrLabel10, XrLabel15, XrLabel16, XrLabel17, Logo, VoucherTitle})
        Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        StylePriority.UseFont = False
        Margins = New DevExpress.Drawing.DXMargins(26F, 24F, 20F, 20F)
        ReportHeader.HeightF = 238F
        Logo.LocationFloat = New DevExpress.Utils.PointFloat(635F, 4F)
        Logo.SizeF = New Drawing.SizeF(134F, 113F)
        Logo.ExpressionBindings.Clear()
        Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
        Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        XrLabel1.ExpressionBindings.Clear()
        XrLabel1.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel"))
        XrLabel1.StylePriority.UseFont = False
        XrLabel1.StylePriority.UseTextAlignment = False
        XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(4F, 0F)
        XrLabel1.SizeF = New Drawing.SizeF(618F, 22F)
        XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14F, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        XrLabel4.ExpressionBindings.Clear()
        XrLabel4.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel"))
        XrLabel4.StylePriority.UseFont = False
        XrLabel4.StylePriority.UseTextAlignment = False
        XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(4F, 24F)
        XrLabel4.SizeF = New Drawing.SizeF(618F, 22F)
        XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11F, DevExpress.Drawing.DXFontStyle.Regular)
        XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        XrLabel15.ExpressionBindings.Clear()
        XrLabel15.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2"))
        XrLabel15.StylePriority.UseFont = False
        XrLabel15.StylePriority.UseTextAlignment = False
        XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(4F, 45F)
        XrLabel15.SizeF = New Drawing.SizeF(618F, 22F)
        XrLabel15.Font = New DevExpress.Drawing.DXFont("Segoe UI", 13F, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        XrLabel16.ExpressionBindings.Clear()
        XrLabel16.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2"))
        XrLabel16.StylePriority.UseFont = False
        XrLabel16.StylePriority.UseTextAlignment = False
        XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(4F, 68F)
        XrLabel16.SizeF = New Drawing.SizeF(618F, 22F)
        XrLabel16.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F, DevExpress.Drawing.DXFontStyle.Regular)
        XrLabel16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        XrLabel10.ExpressionBindings.Clear()
        XrLabel10.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress"))
        XrLabel10.StylePriority.UseFont = False
        XrLabel10.StylePriority.UseTextAlignment = False
        XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(4F, 88F)
        XrLabel10.SizeF = New Drawing.SizeF(618F, 22F)
        XrLabel10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F, DevExpress.Drawing.DXFontStyle.Regular)
        XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        XrLabel17.ExpressionBindings.Clear()
        XrLabel17.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2"))
        XrLabel17.StylePriority.UseFont = False
        XrLabel17.StylePriority.UseTextAlignment = False
        XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(4F, 109F)
        XrLabel17.SizeF = New Drawing.SizeF(618F, 22F)
        XrLabel17.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F, DevExpress.Drawing.DXFontStyle.Regular)
        XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        ' 
        ' VoucherTitle
        ' 
        VoucherTitle.Name = "VoucherTitle"
        VoucherTitle.ExpressionBindings.Clear()
        VoucherTitle.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitel"))
        VoucherTitle.StylePriority.UseFont = False
        VoucherTitle.StylePriority.UseTextAlignment = False
        VoucherTitle.LocationFloat = New DevExpress.Utils.PointFloat(4F, 142F)
        VoucherTitle.SizeF = New Drawing.SizeF(765F, 28F)
        VoucherTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14F, DevExpress.Drawing.DXFontStyle.Bold)
        VoucherTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ' 
        ' XrLabelNo
        ' 
        XrLabelNo.LocationFloat = New DevExpress.Utils.PointFloat(4F, 175F)
        XrLabelNo.SizeF = New Drawing.SizeF(443F, 24F)
        XrLabelNo.ExpressionBindings.Clear()
        XrLabelNo.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'رقم السند: ' + [DocumentNo] + '     |     رقم القيد: ' + [QaidID]"))
        ' 
        ' VoucherDate
        ' 
        VoucherDate.Name = "VoucherDate"
        VoucherDate.LocationFloat = New DevExpress.Utils.PointFloat(459F, 175F)
        VoucherDate.SizeF = New Drawing.SizeF(310F, 24F)
        VoucherDate.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'التاريخ: ' + FormatString('{0:yyyy-MM-dd}', [DocumentDate])"))
        ' 
        ' VoucherAccount
        ' 
        VoucherAccount.Name = "VoucherAccount"
        VoucherAccount.LocationFloat = New DevExpress.Utils.PointFloat(4F, 202F)
        VoucherAccount.SizeF = New Drawing.SizeF(443F, 30F)
        VoucherAccount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        VoucherAccount.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الحساب الرئيسي: ' + [HeaderAccount]"))
        ' 
        ' VoucherCurrency
        ' 
        VoucherCurrency.Name = "VoucherCurrency"
        VoucherCurrency.LocationFloat = New DevExpress.Utils.PointFloat(459F, 202F)
        VoucherCurrency.SizeF = New Drawing.SizeF(310F, 30F)
        VoucherCurrency.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?CurrencyCaption"))
        ReportHeader.Controls.AddRange(New XRControl() {VoucherDate, VoucherAccount, VoucherCurrency})
        ' 
        ' ColumnHeader
        ' 
        ColumnHeader.Name = "ColumnHeader"
        ColumnHeader.HeightF = 29F
        ColumnHeader.RepeatEveryPage = True
        ColumnHeader.GroupUnion = GroupUnion.WithFirstDetail
        ' 
        ' ColumnTitles
        ' 
        ColumnTitles.Name = "ColumnTitles"
        ColumnTitles.SizeF = New Drawing.SizeF(777F, 29F)
        ColumnTitles.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        ColumnTitles.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        ColumnTitles.Borders = DevExpress.XtraPrinting.BorderSide.All
        ColumnTitles.BorderColor = Color.Gray
        ColumnTitles.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ColumnTitles.Rows.Add(TitleRow)
        TitleRow.Cells.AddRange(New XRTableCell() {TitleAccount, TitleAmount, TitleDirection, TitleCost, TitleNote})
        ColumnHeader.Controls.Add(ColumnTitles)
        Bands.Add(ColumnHeader)
        Detail.Controls.Clear()
        Detail.HeightF = 29F
        VoucherRows.Name = "VoucherRows"
        VoucherRows.SizeF = New Drawing.SizeF(777F, 29F)
        VoucherRows.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherRows.Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom
        VoucherRows.BorderColor = Color.Gray
        VoucherRows.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        VoucherRows.Rows.Add(DataRow)
        DataRow.Cells.AddRange(New XRTableCell() {ValueAccount, ValueAmount, ValueDirection, ValueCost, ValueNote})
        Detail.Controls.Add(VoucherRows)
        TitleNote.Name = "TitleNote"
        TitleNote.Text = "البيان"
        TitleNote.Weight = 217R
        ValueNote.Name = "ValueNote"
        ValueNote.Weight = 217R
        ValueNote.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 3, 3, 100F)
        ValueNote.CanGrow = True
        ValueNote.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Note]"))
        TitleCost.Name = "TitleCost"
        TitleCost.Text = "مركز التكلفة"
        TitleCost.Weight = 110R
        ValueCost.Name = "ValueCost"
        ValueCost.Weight = 110R
        ValueCost.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 3, 3, 100F)
        ValueCost.CanGrow = True
        ValueCost.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CostName]"))
        TitleDirection.Name = "TitleDirection"
        TitleDirection.Text = "دخول / خروج"
        TitleDirection.Weight = 100R
        ValueDirection.Name = "ValueDirection"
        ValueDirection.Weight = 100R
        ValueDirection.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 3, 3, 100F)
        ValueDirection.CanGrow = True
        ValueDirection.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Direction]"))
        CType(ValueDirection, XRLabel).TextFormatString = ""
        ValueDirection.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TitleAmount.Name = "TitleAmount"
        TitleAmount.Text = "المبلغ"
        TitleAmount.Weight = 100R
        ValueAmount.Name = "ValueAmount"
        ValueAmount.Weight = 100R
        ValueAmount.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 3, 3, 100F)
        ValueAmount.CanGrow = True
        ValueAmount.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AmountText]"))
        CType(ValueAmount, XRLabel).TextFormatString = "{0:n3}"
        ValueAmount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TitleAccount.Name = "TitleAccount"
        TitleAccount.Text = "الحساب"
        TitleAccount.Weight = 250R
        ValueAccount.Name = "ValueAccount"
        ValueAccount.Weight = 250R
        ValueAccount.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 3, 3, 100F)
        ValueAccount.CanGrow = True
        ValueAccount.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AccountName]"))
        ' 
        ' ReportFooter
        ' 
        ReportFooter.Controls.Clear()
        ReportFooter.HeightF = 237F
        ReportFooter.KeepTogether = True
        ' 
        ' VoucherTotals
        ' 
        VoucherTotals.Name = "VoucherTotals"
        VoucherTotals.LocationFloat = New DevExpress.Utils.PointFloat(4F, 7F)
        VoucherTotals.SizeF = New Drawing.SizeF(373F, 28F)
        VoucherTotals.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11F, DevExpress.Drawing.DXFontStyle.Bold)
        VoucherTotals.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        VoucherTotals.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'إجمالي الدخول: ' + FormatString('{0:n3}', ?TotalIncoming)"))
        ' 
        ' VoucherWords
        ' 
        VoucherWords.Name = "VoucherWords"
        VoucherWords.LocationFloat = New DevExpress.Utils.PointFloat(4F, 66F)
        VoucherWords.SizeF = New Drawing.SizeF(765F, 33F)
        VoucherWords.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherWords.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        VoucherWords.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?CharTotal"))
        ' 
        ' VoucherNote
        ' 
        VoucherNote.Name = "VoucherNote"
        VoucherNote.LocationFloat = New DevExpress.Utils.PointFloat(4F, 105F)
        VoucherNote.SizeF = New Drawing.SizeF(633F, 47F)
        VoucherNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        VoucherNote.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraNote"))
        ' 
        ' VoucherState
        ' 
        VoucherState.Name = "VoucherState"
        VoucherState.LocationFloat = New DevExpress.Utils.PointFloat(4F, 153F)
        VoucherState.SizeF = New Drawing.SizeF(633F, 24F)
        VoucherState.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        VoucherState.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?StateCaption"))
        ' 
        ' BarCode_label
        ' 
        BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(659F, 105F)
        BarCode_label.SizeF = New Drawing.SizeF(110F, 110F)
        BarCode_label.Symbology = New DevExpress.XtraPrinting.BarCode.QRCodeGenerator()
        BarCode_label.ExpressionBindings.Clear()
        BarCode_label.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[QRCode]"))
        ' 
        ' PreparedSignature
        ' 
        PreparedSignature.Name = "PreparedSignature"
        PreparedSignature.LocationFloat = New DevExpress.Utils.PointFloat(4F, 180F)
        PreparedSignature.SizeF = New Drawing.SizeF(303F, 24F)
        PreparedSignature.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        PreparedSignature.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'أعده: ' + ?UserName"))
        ' 
        ' ReceiverSignature
        ' 
        ReceiverSignature.Name = "ReceiverSignature"
        ReceiverSignature.LocationFloat = New DevExpress.Utils.PointFloat(327F, 180F)
        ReceiverSignature.SizeF = New Drawing.SizeF(310F, 24F)
        ReceiverSignature.Text = "المستلم: ........................"
        ' 
        ' UserSingImage
        ' 
        UserSingImage.LocationFloat = New DevExpress.Utils.PointFloat(182F, 205F)
        UserSingImage.SizeF = New Drawing.SizeF(125F, 28F)
        ' 
        ' XrPageInfo2
        ' 
        XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(4F, 0F)
        XrPageInfo2.SizeF = New Drawing.SizeF(173F, 20F)
        ' 
        ' XrLabel3
        ' 
        XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(219F, 0F)
        XrLabel3.SizeF = New Drawing.SizeF(550F, 20F)
        ReportFooter.Controls.AddRange(New XRControl() {VoucherTotals, VoucherWords, VoucherNote, VoucherState, BarCode_label, PreparedSignature, ReceiverSignature, UserSingImage})
        ' 
        ' VoucherPageFooter
        ' 
        VoucherPageFooter.Name = "VoucherPageFooter"
        VoucherPageFooter.HeightF = 24F
        VoucherPageFooter.Controls.AddRange(New XRControl() {XrPageInfo2, XrLabel3})
        ' 
        ' CurrencyCaption
        ' 
        CurrencyCaption.Name = "CurrencyCaption"
        CurrencyCaption.Visible = False
        ' 
        ' TotalOutgoing
        ' 
        TotalOutgoing.Name = "TotalOutgoing"
        TotalOutgoing.Type = GetType(Decimal)
        TotalOutgoing.Value = Decimal.Zero
        TotalOutgoing.Visible = False
        ' 
        ' TotalIncoming
        ' 
        TotalIncoming.Name = "TotalIncoming"
        TotalIncoming.Type = GetType(Decimal)
        TotalIncoming.Value = Decimal.Zero
        TotalIncoming.Visible = False
        ' 
        ' StateCaption
        ' 
        StateCaption.Name = "StateCaption"
        StateCaption.Visible = False
        Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {CurrencyCaption, TotalOutgoing, TotalIncoming, StateCaption})
        VoucherDate.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherDate.StylePriority.UseFont = False
        VoucherDate.StylePriority.UseTextAlignment = False
        VoucherAccount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherAccount.StylePriority.UseFont = False
        VoucherAccount.StylePriority.UseTextAlignment = False
        VoucherCurrency.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherCurrency.StylePriority.UseFont = False
        VoucherCurrency.StylePriority.UseTextAlignment = False
        VoucherTotals.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherTotals.StylePriority.UseFont = False
        VoucherTotals.StylePriority.UseTextAlignment = False
        VoucherWords.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherWords.StylePriority.UseFont = False
        VoucherWords.StylePriority.UseTextAlignment = False
        VoucherNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherNote.StylePriority.UseFont = False
        VoucherNote.StylePriority.UseTextAlignment = False
        VoucherState.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        VoucherState.StylePriority.UseFont = False
        VoucherState.StylePriority.UseTextAlignment = False
        ReceiverSignature.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        ReceiverSignature.StylePriority.UseFont = False
        ReceiverSignature.StylePriority.UseTextAlignment = False
        PreparedSignature.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        PreparedSignature.StylePriority.UseFont = False
        PreparedSignature.StylePriority.UseTextAlignment = False
        TitleNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleNote.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleNote.BorderColor = Color.Gray
        TitleNote.StylePriority.UseFont = False
        TitleNote.StylePriority.UseBorders = False
        TitleNote.StylePriority.UseBorderColor = False
        TitleNote.StylePriority.UseTextAlignment = False
        TitleNote.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleNote.StylePriority.UseBackColor = False
        TitleNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ValueNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F, DevExpress.Drawing.DXFontStyle.Regular)
        ValueNote.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueNote.BorderColor = Color.Gray
        ValueNote.StylePriority.UseFont = False
        ValueNote.StylePriority.UseBorders = False
        ValueNote.StylePriority.UseBorderColor = False
        ValueNote.StylePriority.UseTextAlignment = False
        TitleCost.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleCost.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleCost.BorderColor = Color.Gray
        TitleCost.StylePriority.UseFont = False
        TitleCost.StylePriority.UseBorders = False
        TitleCost.StylePriority.UseBorderColor = False
        TitleCost.StylePriority.UseTextAlignment = False
        TitleCost.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleCost.StylePriority.UseBackColor = False
        TitleCost.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ValueCost.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F, DevExpress.Drawing.DXFontStyle.Regular)
        ValueCost.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueCost.BorderColor = Color.Gray
        ValueCost.StylePriority.UseFont = False
        ValueCost.StylePriority.UseBorders = False
        ValueCost.StylePriority.UseBorderColor = False
        ValueCost.StylePriority.UseTextAlignment = False
        TitleDirection.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleDirection.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleDirection.BorderColor = Color.Gray
        TitleDirection.StylePriority.UseFont = False
        TitleDirection.StylePriority.UseBorders = False
        TitleDirection.StylePriority.UseBorderColor = False
        TitleDirection.StylePriority.UseTextAlignment = False
        TitleDirection.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleDirection.StylePriority.UseBackColor = False
        TitleDirection.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ValueDirection.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F, DevExpress.Drawing.DXFontStyle.Regular)
        ValueDirection.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueDirection.BorderColor = Color.Gray
        ValueDirection.StylePriority.UseFont = False
        ValueDirection.StylePriority.UseBorders = False
        ValueDirection.StylePriority.UseBorderColor = False
        ValueDirection.StylePriority.UseTextAlignment = False
        TitleAmount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleAmount.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleAmount.BorderColor = Color.Gray
        TitleAmount.StylePriority.UseFont = False
        TitleAmount.StylePriority.UseBorders = False
        TitleAmount.StylePriority.UseBorderColor = False
        TitleAmount.StylePriority.UseTextAlignment = False
        TitleAmount.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleAmount.StylePriority.UseBackColor = False
        TitleAmount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ValueAmount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F, DevExpress.Drawing.DXFontStyle.Regular)
        ValueAmount.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueAmount.BorderColor = Color.Gray
        ValueAmount.StylePriority.UseFont = False
        ValueAmount.StylePriority.UseBorders = False
        ValueAmount.StylePriority.UseBorderColor = False
        ValueAmount.StylePriority.UseTextAlignment = False
        TitleAccount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleAccount.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleAccount.BorderColor = Color.Gray
        TitleAccount.StylePriority.UseFont = False
        TitleAccount.StylePriority.UseBorders = False
        TitleAccount.StylePriority.UseBorderColor = False
        TitleAccount.StylePriority.UseTextAlignment = False
        TitleAccount.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleAccount.StylePriority.UseBackColor = False
        TitleAccount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ValueAccount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F, DevExpress.Drawing.DXFontStyle.Regular)
        ValueAccount.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueAccount.BorderColor = Color.Gray
        ValueAccount.StylePriority.UseFont = False
        ValueAccount.StylePriority.UseBorders = False
        ValueAccount.StylePriority.UseBorderColor = False
        ValueAccount.StylePriority.UseTextAlignment = False
        ' 
        ' OutgoingSummary
        ' 
        OutgoingSummary.Name = "OutgoingSummary"
        OutgoingSummary.LocationFloat = New DevExpress.Utils.PointFloat(396F, 7F)
        OutgoingSummary.SizeF = New Drawing.SizeF(373F, 28F)
        OutgoingSummary.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11F, DevExpress.Drawing.DXFontStyle.Bold)
        OutgoingSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        OutgoingSummary.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'إجمالي الخروج: " & ChrW(&H200E) & "' + FormatString('{0:n3}', ?TotalOutgoing)"))
        ' 
        ' NetSummary
        ' 
        NetSummary.Name = "NetSummary"
        NetSummary.LocationFloat = New DevExpress.Utils.PointFloat(4F, 38F)
        NetSummary.SizeF = New Drawing.SizeF(765F, 25F)
        NetSummary.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12F, DevExpress.Drawing.DXFontStyle.Bold)
        NetSummary.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        NetSummary.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'صافي الحركة: ' + FormatString('{0:n3}', ?NetAmount)"))
        ' 
        ' NegativeAmountRule
        ' 
        NegativeAmountRule.Name = "NegativeAmountRule"
        NegativeAmountRule.Condition = "[Amount] < 0"
        NegativeAmountRule.Formatting.ForeColor = Color.Red
        ' 
        ' NegativeOutgoingRule
        ' 
        NegativeOutgoingRule.Name = "NegativeOutgoingRule"
        NegativeOutgoingRule.Condition = "?TotalOutgoing < 0"
        NegativeOutgoingRule.Formatting.ForeColor = Color.Red
        FormattingRuleSheet.AddRange(New FormattingRule() {NegativeAmountRule, NegativeOutgoingRule})
        OutgoingSummary.FormattingRules.Add(NegativeOutgoingRule)
        ReportFooter.Controls.AddRange(New XRControl() {OutgoingSummary, NetSummary})
        ' 
        ' NetAmount
        ' 
        NetAmount.Name = "NetAmount"
        NetAmount.Type = GetType(Decimal)
        NetAmount.Value = Decimal.Zero
        NetAmount.Visible = False
        Parameters.Add(NetAmount)
        CType(ValueAmount, XRLabel).RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        ValueNote.ForeColor = Color.Black
        ValueNote.StylePriority.UseForeColor = False
        ValueNote.FormattingRules.Add(NegativeAmountRule)
        ValueNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        ValueCost.ForeColor = Color.Black
        ValueCost.StylePriority.UseForeColor = False
        ValueCost.FormattingRules.Add(NegativeAmountRule)
        ValueCost.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ValueDirection.ForeColor = Color.Black
        ValueDirection.StylePriority.UseForeColor = False
        ValueDirection.FormattingRules.Add(NegativeAmountRule)
        ValueDirection.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ValueAmount.ForeColor = Color.Black
        ValueAmount.StylePriority.UseForeColor = False
        ValueAmount.FormattingRules.Add(NegativeAmountRule)
        ValueAmount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ValueAccount.ForeColor = Color.Black
        ValueAccount.StylePriority.UseForeColor = False
        ValueAccount.FormattingRules.Add(NegativeAmountRule)
        ValueAccount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        XrLabel16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        XrLabelNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        VoucherAccount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        VoucherCurrency.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        VoucherDate.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        VoucherNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        VoucherState.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        VoucherTotals.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        VoucherWords.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        ReceiverSignature.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        PreparedSignature.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        CType(ColumnTitles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(VoucherRows, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        TitleAccount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleAccount.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleAccount.BorderColor = Color.Gray
        TitleAccount.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleAmount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleAmount.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleAmount.BorderColor = Color.Gray
        TitleAmount.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleDirection.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleDirection.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleDirection.BorderColor = Color.Gray
        TitleDirection.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleCost.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleCost.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleCost.BorderColor = Color.Gray
        TitleCost.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        TitleNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        TitleNote.Borders = DevExpress.XtraPrinting.BorderSide.All
        TitleNote.BorderColor = Color.Gray
        TitleNote.BackColor = Color.FromArgb(CByte(235), CByte(237), CByte(240))
        ValueAccount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        ValueAccount.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueAccount.BorderColor = Color.Gray
        ValueAmount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        ValueAmount.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueAmount.BorderColor = Color.Gray
        ValueDirection.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        ValueDirection.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueDirection.BorderColor = Color.Gray
        ValueCost.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        ValueCost.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueCost.BorderColor = Color.Gray
        ValueNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10F)
        ValueNote.Borders = DevExpress.XtraPrinting.BorderSide.All
        ValueNote.BorderColor = Color.Gray
        XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14F, DevExpress.Drawing.DXFontStyle.Bold)
        VoucherTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 13F, DevExpress.Drawing.DXFontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Repeats on each page and stays with the first detail row, so the titles never print alone.
    ''' </summary>
    Friend WithEvents ColumnHeader As DevExpress.XtraReports.UI.GroupHeaderBand
    ''' <summary>
    ''' Cell order Account, Amount, Direction, Cost, Note matches DataRow, so each title sits over
    ''' its value.
    ''' </summary>
    Friend WithEvents ColumnTitles As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents TitleRow As DevExpress.XtraReports.UI.XRTableRow
    ''' <summary>
    ''' Cell weights 250+100+100+110+217 = 777, the table width. Keep both tables' weights equal so
    ''' the columns line up.
    ''' </summary>
    Friend WithEvents VoucherRows As DevExpress.XtraReports.UI.XRTable
    ''' <summary>
    ''' Binds AccountName, AmountText, Direction, CostName and Note from each row.
    ''' </summary>
    Friend WithEvents DataRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents VoucherDate As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents VoucherAccount As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents VoucherCurrency As DevExpress.XtraReports.UI.XRLabel
    ''' <summary>
    ''' Shows only TotalIncoming and shares the y=7 line with OutgoingSummary.
    ''' </summary>
    Friend WithEvents VoucherTotals As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents VoucherWords As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents VoucherNote As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents VoucherState As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReceiverSignature As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PreparedSignature As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TitleNote As DevExpress.XtraReports.UI.XRTableCell
    ''' <summary>
    ''' Every value cell carries NegativeAmountRule, so a row with Amount -5 prints red across all
    ''' five cells.
    ''' </summary>
    Friend WithEvents ValueNote As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleCost As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueCost As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleDirection As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueDirection As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleAmount As DevExpress.XtraReports.UI.XRTableCell
    ''' <summary>
    ''' Shows AmountText, but the red rule tests the numeric Amount field.
    ''' </summary>
    Friend WithEvents ValueAmount As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleAccount As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueAccount As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CurrencyCaption As DevExpress.XtraReports.Parameters.Parameter
    ''' <summary>
    ''' Totals default to 0 and are printed as given. They are not summed from the rows.
    ''' </summary>
    Friend WithEvents TotalOutgoing As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TotalIncoming As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents StateCaption As DevExpress.XtraReports.Parameters.Parameter
    ''' <summary>
    ''' Its font is set twice. The later 13pt bold wins.
    ''' </summary>
    Friend WithEvents VoucherTitle As DevExpress.XtraReports.UI.XRLabel
    ''' <summary>
    ''' The left-to-right mark before the number keeps the formatted amount ordered correctly inside
    ''' the RTL caption. NegativeOutgoingRule reddens it when TotalOutgoing is below zero.
    ''' </summary>
    Friend WithEvents OutgoingSummary As DevExpress.XtraReports.UI.XRLabel
    ''' <summary>
    ''' Prints NetAmount as passed in; it is not derived from the incoming and outgoing totals.
    ''' </summary>
    Friend WithEvents NetSummary As DevExpress.XtraReports.UI.XRLabel
    ''' <summary>
    ''' Tests the numeric Amount field, which the data source must supply even though no cell shows
    ''' it.
    ''' </summary>
    Friend WithEvents NegativeAmountRule As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents NegativeOutgoingRule As DevExpress.XtraReports.UI.FormattingRule
    Friend WithEvents NetAmount As DevExpress.XtraReports.Parameters.Parameter
End Class
