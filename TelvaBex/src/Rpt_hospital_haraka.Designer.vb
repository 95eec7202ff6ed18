<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Rpt_hospital_haraka
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.PicLogo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabelName1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelName2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelAddress = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelTitel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelPeriod = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTableHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrHeadCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableDetail = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrEiadaNaqdyTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrEiadaComTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell16 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableSum = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSumEiadaNaqdyTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumEiadaComTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell19 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumErad = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabelUser = New DevExpress.XtraReports.UI.XRLabel()
        Me.FromDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ToDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.titel2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.name1 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.name2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.address = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SumErad = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PicLogo.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.PicLogo.Name = "PicLogo"
        Me.PicLogo.SizeF = New System.Drawing.SizeF(90.0!, 70.0!)
        Me.PicLogo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrLabelName1.Name = "XrLabelName1"
        Me.XrLabelName1.LocationFloat = New DevExpress.Utils.PointFloat(100.0!, 0.0!)
        Me.XrLabelName1.SizeF = New System.Drawing.SizeF(686.0!, 26.0!)
        Me.XrLabelName1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!)
        Me.XrLabelName1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelName1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?name1")})
        Me.XrLabelName2.Name = "XrLabelName2"
        Me.XrLabelName2.LocationFloat = New DevExpress.Utils.PointFloat(100.0!, 28.0!)
        Me.XrLabelName2.SizeF = New System.Drawing.SizeF(686.0!, 21.0!)
        Me.XrLabelName2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        Me.XrLabelName2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelName2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?name2")})
        Me.XrLabelAddress.Name = "XrLabelAddress"
        Me.XrLabelAddress.LocationFloat = New DevExpress.Utils.PointFloat(100.0!, 51.0!)
        Me.XrLabelAddress.SizeF = New System.Drawing.SizeF(686.0!, 20.0!)
        Me.XrLabelAddress.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabelAddress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelAddress.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?address")})
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(100.0!, 73.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(686.0!, 26.0!)
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabel1.Text = "تقرير حركة المستشفى"
        Me.XrLabelTitel2.Name = "XrLabelTitel2"
        Me.XrLabelTitel2.LocationFloat = New DevExpress.Utils.PointFloat(100.0!, 101.0!)
        Me.XrLabelTitel2.SizeF = New System.Drawing.SizeF(686.0!, 20.0!)
        Me.XrLabelTitel2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabelTitel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelTitel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?titel2")})
        Me.XrLabelPeriod.Name = "XrLabelPeriod"
        Me.XrLabelPeriod.LocationFloat = New DevExpress.Utils.PointFloat(100.0!, 123.0!)
        Me.XrLabelPeriod.SizeF = New System.Drawing.SizeF(686.0!, 20.0!)
        Me.XrLabelPeriod.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabelPeriod.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelPeriod.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Concat(FormatString('{0:yyyy-MM-dd}', ?FromDate), ' - ', FormatString('{0:yyyy-MM-dd}', ?ToDate))")})
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PicLogo, Me.XrLabelName1, Me.XrLabelName2, Me.XrLabelAddress, Me.XrLabel1, Me.XrLabelTitel2, Me.XrLabelPeriod})
        Me.ReportHeader.HeightF = 145.0!
        Me.ReportHeader.Name = "ReportHeader"
        Me.XrHeadCell1.Name = "XrHeadCell1"
        Me.XrHeadCell1.Weight = 1.0R
        Me.XrHeadCell1.Text = "رقم الطبيب"
        Me.XrHeadCell2.Name = "XrHeadCell2"
        Me.XrHeadCell2.Weight = 1.0R
        Me.XrHeadCell2.Text = "عدد النقدي"
        Me.XrHeadCell3.Name = "XrHeadCell3"
        Me.XrHeadCell3.Weight = 1.0R
        Me.XrHeadCell3.Text = "إجمالي النقدي"
        Me.XrHeadCell4.Name = "XrHeadCell4"
        Me.XrHeadCell4.Weight = 1.0R
        Me.XrHeadCell4.Text = "عدد الشركات"
        Me.XrHeadCell5.Name = "XrHeadCell5"
        Me.XrHeadCell5.Weight = 1.0R
        Me.XrHeadCell5.Text = "إجمالي الشركات"
        Me.XrHeadCell6.Name = "XrHeadCell6"
        Me.XrHeadCell6.Weight = 1.0R
        Me.XrHeadCell6.Text = "المدفوع"
        Me.XrHeadCell7.Name = "XrHeadCell7"
        Me.XrHeadCell7.Weight = 1.0R
        Me.XrHeadCell7.Text = "نصيب الطبيب نقدي"
        Me.XrHeadCell8.Name = "XrHeadCell8"
        Me.XrHeadCell8.Weight = 1.0R
        Me.XrHeadCell8.Text = "نصيب الطبيب شركات"
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrHeadCell1, Me.XrHeadCell2, Me.XrHeadCell3, Me.XrHeadCell4, Me.XrHeadCell5, Me.XrHeadCell6, Me.XrHeadCell7, Me.XrHeadCell8})
        Me.XrTableRow1.Name = "XrTableRow1"
        Me.XrTableRow1.Weight = 1.0R
        Me.XrTableHeader.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow1})
        Me.XrTableHeader.Name = "XrTableHeader"
        Me.XrTableHeader.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.XrTableHeader.SizeF = New System.Drawing.SizeF(786.0!, 25.0!)
        Me.XrTableHeader.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableHeader})
        Me.PageHeader.HeightF = 25.0!
        Me.PageHeader.Name = "PageHeader"
        Me.XrCell9.Name = "XrCell9"
        Me.XrCell9.Weight = 1.0R
        Me.XrCell9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocNo]")})
        Me.XrCell10.Name = "XrCell10"
        Me.XrCell10.Weight = 1.0R
        Me.XrCell10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SickNaqdyCount]")})
        Me.XrEiadaNaqdyTotal.Name = "XrEiadaNaqdyTotal"
        Me.XrEiadaNaqdyTotal.Weight = 1.0R
        Me.XrEiadaNaqdyTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NaqdyTotal]")})
        Me.XrCell12.Name = "XrCell12"
        Me.XrCell12.Weight = 1.0R
        Me.XrCell12.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ComSickCount]")})
        Me.XrEiadaComTotal.Name = "XrEiadaComTotal"
        Me.XrEiadaComTotal.Weight = 1.0R
        Me.XrEiadaComTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ComTotal]")})
        Me.XrCell14.Name = "XrCell14"
        Me.XrCell14.Weight = 1.0R
        Me.XrCell14.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[almadfo]")})
        Me.XrCell15.Name = "XrCell15"
        Me.XrCell15.Weight = 1.0R
        Me.XrCell15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocNaqdyTotal]")})
        Me.XrCell16.Name = "XrCell16"
        Me.XrCell16.Weight = 1.0R
        Me.XrCell16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocComTotal]")})
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell9, Me.XrCell10, Me.XrEiadaNaqdyTotal, Me.XrCell12, Me.XrEiadaComTotal, Me.XrCell14, Me.XrCell15, Me.XrCell16})
        Me.XrTableRow2.Name = "XrTableRow2"
        Me.XrTableRow2.Weight = 1.0R
        Me.XrTableDetail.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow2})
        Me.XrTableDetail.Name = "XrTableDetail"
        Me.XrTableDetail.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.XrTableDetail.SizeF = New System.Drawing.SizeF(786.0!, 25.0!)
        Me.XrTableDetail.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableDetail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableDetail.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableDetail})
        Me.Detail.HeightF = 25.0!
        Me.Detail.Name = "Detail"
        Me.XrSumEiadaNaqdyTotal.Name = "XrSumEiadaNaqdyTotal"
        Me.XrSumEiadaNaqdyTotal.Weight = 1.0R
        Me.XrSumEiadaNaqdyTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum(ToDecimal([NaqdyTotal]))")})
        Me.XrSumEiadaComTotal.Name = "XrSumEiadaComTotal"
        Me.XrSumEiadaComTotal.Weight = 1.0R
        Me.XrSumEiadaComTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum(ToDecimal([ComTotal]))")})
        Me.XrTableCell19.Name = "XrTableCell19"
        Me.XrTableCell19.Weight = 1.0R
        Me.XrTableCell19.Text = "الإيراد"
        Me.XrSumErad.Name = "XrSumErad"
        Me.XrSumErad.Weight = 1.0R
        Me.XrSumErad.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SumErad")})
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSumEiadaNaqdyTotal, Me.XrSumEiadaComTotal, Me.XrTableCell19, Me.XrSumErad})
        Me.XrTableRow3.Name = "XrTableRow3"
        Me.XrTableRow3.Weight = 1.0R
        Me.XrTableSum.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow3})
        Me.XrTableSum.Name = "XrTableSum"
        Me.XrTableSum.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.XrTableSum.SizeF = New System.Drawing.SizeF(786.0!, 25.0!)
        Me.XrTableSum.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrTableSum.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableSum.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTableSum})
        Me.ReportFooter.HeightF = 25.0!
        Me.ReportFooter.Name = "ReportFooter"
        Me.XrPageInfo1.Name = "XrPageInfo1"
        Me.XrPageInfo1.TextFormatString = "{0} / {1}"
        Me.XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.XrPageInfo1.SizeF = New System.Drawing.SizeF(150.0!, 20.0!)
        Me.XrLabelUser.Name = "XrLabelUser"
        Me.XrLabelUser.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        Me.XrLabelUser.LocationFloat = New DevExpress.Utils.PointFloat(586.0!, 0!)
        Me.XrLabelUser.SizeF = New System.Drawing.SizeF(200.0!, 20.0!)
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPageInfo1, Me.XrLabelUser})
        Me.PageFooter.HeightF = 22.0!
        Me.PageFooter.Name = "PageFooter"
        Me.TopMargin.HeightF = 20.0!
        Me.TopMargin.Name = "TopMargin"
        Me.BottomMargin.HeightF = 20.0!
        Me.BottomMargin.Name = "BottomMargin"
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Description = "FromDate"
        Me.FromDate.Visible = False
        Me.FromDate.Type = GetType(System.DateTime)
        Me.FromDate.AllowNull = True
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Description = "ToDate"
        Me.ToDate.Visible = False
        Me.ToDate.Type = GetType(System.DateTime)
        Me.ToDate.AllowNull = True
        Me.titel2.Name = "titel2"
        Me.titel2.Description = "titel2"
        Me.titel2.Visible = False
        Me.titel2.AllowNull = True
        Me.name1.Name = "name1"
        Me.name1.Description = "name1"
        Me.name1.Visible = False
        Me.name1.AllowNull = True
        Me.name2.Name = "name2"
        Me.name2.Description = "name2"
        Me.name2.Visible = False
        Me.name2.AllowNull = True
        Me.address.Name = "address"
        Me.address.Description = "address"
        Me.address.Visible = False
        Me.address.AllowNull = True
        Me.UserName.Name = "UserName"
        Me.UserName.Description = "UserName"
        Me.UserName.Visible = False
        Me.UserName.AllowNull = True
        Me.SumErad.Name = "SumErad"
        Me.SumErad.Description = "SumErad"
        Me.SumErad.Visible = False
        Me.SumErad.Type = GetType(System.Decimal)
        Me.SumErad.AllowNull = True
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.PageHeader, Me.Detail, Me.ReportFooter, Me.PageFooter})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FromDate, Me.ToDate, Me.titel2, Me.name1, Me.name2, Me.address, Me.UserName, Me.SumErad})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents PicLogo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLabelName1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelName2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelAddress As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelTitel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelPeriod As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrHeadCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell8 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableDetail As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrEiadaNaqdyTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrEiadaComTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell16 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableSum As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrSumEiadaNaqdyTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumEiadaComTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell19 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumErad As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabelUser As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FromDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ToDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents titel2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents name1 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents name2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents address As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SumErad As DevExpress.XtraReports.Parameters.Parameter
End Class
