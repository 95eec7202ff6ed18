<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Rpt_harakat_esteqbal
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
        Me.XrHeadCell9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell13 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableDetail = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell16 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell17 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell18 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell19 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell20 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell21 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell22 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell23 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell24 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell25 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell26 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell27 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell28 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableSum = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrNaqdyPrivateCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumNaqdyPrivate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrAjelPrivateCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumAjelPrivate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrNaqdyCompanyCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumNaqdyCompany = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrAjelCompanyCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumAjelCompany = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumAllCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumAll = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabelUser = New DevExpress.XtraReports.UI.XRLabel()
        Me.FromDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ToDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TxtSumNaqdyPrivate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TxtSumAjelPrivate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TxtSumNaqdyCompany = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TxtSumAjelCompany = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SumAll = New DevExpress.XtraReports.Parameters.Parameter()
        Me.titel2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.name1 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.name2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.address = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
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
        Me.XrLabel1.Text = "تقرير حركة الاستقبال"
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
        Me.XrHeadCell1.Text = "التاريخ"
        Me.XrHeadCell2.Name = "XrHeadCell2"
        Me.XrHeadCell2.Weight = 1.0R
        Me.XrHeadCell2.Text = "الفترة"
        Me.XrHeadCell3.Name = "XrHeadCell3"
        Me.XrHeadCell3.Weight = 1.0R
        Me.XrHeadCell3.Text = "رقم المستند"
        Me.XrHeadCell4.Name = "XrHeadCell4"
        Me.XrHeadCell4.Weight = 1.0R
        Me.XrHeadCell4.Text = "اسم الحالة"
        Me.XrHeadCell5.Name = "XrHeadCell5"
        Me.XrHeadCell5.Weight = 1.0R
        Me.XrHeadCell5.Text = "نوع الزيارة"
        Me.XrHeadCell6.Name = "XrHeadCell6"
        Me.XrHeadCell6.Weight = 1.0R
        Me.XrHeadCell6.Text = "اسم القسم"
        Me.XrHeadCell7.Name = "XrHeadCell7"
        Me.XrHeadCell7.Weight = 1.0R
        Me.XrHeadCell7.Text = "اسم الطبيب"
        Me.XrHeadCell8.Name = "XrHeadCell8"
        Me.XrHeadCell8.Weight = 1.0R
        Me.XrHeadCell8.Text = "شركة التأمين"
        Me.XrHeadCell9.Name = "XrHeadCell9"
        Me.XrHeadCell9.Weight = 1.0R
        Me.XrHeadCell9.Text = "الإجمالي"
        Me.XrHeadCell10.Name = "XrHeadCell10"
        Me.XrHeadCell10.Weight = 1.0R
        Me.XrHeadCell10.Text = "الخصم"
        Me.XrHeadCell11.Name = "XrHeadCell11"
        Me.XrHeadCell11.Weight = 1.0R
        Me.XrHeadCell11.Text = "الصافي"
        Me.XrHeadCell12.Name = "XrHeadCell12"
        Me.XrHeadCell12.Weight = 1.0R
        Me.XrHeadCell12.Text = "المدفوع"
        Me.XrHeadCell13.Name = "XrHeadCell13"
        Me.XrHeadCell13.Weight = 1.0R
        Me.XrHeadCell13.Text = "الباقي"
        Me.XrHeadCell14.Name = "XrHeadCell14"
        Me.XrHeadCell14.Weight = 1.0R
        Me.XrHeadCell14.Text = "طريقة الدفع"
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrHeadCell1, Me.XrHeadCell2, Me.XrHeadCell3, Me.XrHeadCell4, Me.XrHeadCell5, Me.XrHeadCell6, Me.XrHeadCell7, Me.XrHeadCell8, Me.XrHeadCell9, Me.XrHeadCell10, Me.XrHeadCell11, Me.XrHeadCell12, Me.XrHeadCell13, Me.XrHeadCell14})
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
        Me.XrCell15.Name = "XrCell15"
        Me.XrCell15.Weight = 1.0R
        Me.XrCell15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SaveDate]")})
        Me.XrCell16.Name = "XrCell16"
        Me.XrCell16.Weight = 1.0R
        Me.XrCell16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[VisitFatra]")})
        Me.XrCell17.Name = "XrCell17"
        Me.XrCell17.Weight = 1.0R
        Me.XrCell17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FatoraID]")})
        Me.XrCell18.Name = "XrCell18"
        Me.XrCell18.Weight = 1.0R
        Me.XrCell18.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SickName]")})
        Me.XrCell19.Name = "XrCell19"
        Me.XrCell19.Weight = 1.0R
        Me.XrCell19.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[VisitType]")})
        Me.XrCell20.Name = "XrCell20"
        Me.XrCell20.Weight = 1.0R
        Me.XrCell20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EiadaName]")})
        Me.XrCell21.Name = "XrCell21"
        Me.XrCell21.Weight = 1.0R
        Me.XrCell21.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocName]")})
        Me.XrCell22.Name = "XrCell22"
        Me.XrCell22.Weight = 1.0R
        Me.XrCell22.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ComName]")})
        Me.XrCell23.Name = "XrCell23"
        Me.XrCell23.Weight = 1.0R
        Me.XrCell23.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Total]")})
        Me.XrCell24.Name = "XrCell24"
        Me.XrCell24.Weight = 1.0R
        Me.XrCell24.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Alkhasm]")})
        Me.XrCell25.Name = "XrCell25"
        Me.XrCell25.Weight = 1.0R
        Me.XrCell25.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Alsafy]")})
        Me.XrCell26.Name = "XrCell26"
        Me.XrCell26.Weight = 1.0R
        Me.XrCell26.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TotalAlmadfo]")})
        Me.XrCell27.Name = "XrCell27"
        Me.XrCell27.Weight = 1.0R
        Me.XrCell27.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Albaqy]")})
        Me.XrCell28.Name = "XrCell28"
        Me.XrCell28.Weight = 1.0R
        Me.XrCell28.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PayMethodName]")})
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell15, Me.XrCell16, Me.XrCell17, Me.XrCell18, Me.XrCell19, Me.XrCell20, Me.XrCell21, Me.XrCell22, Me.XrCell23, Me.XrCell24, Me.XrCell25, Me.XrCell26, Me.XrCell27, Me.XrCell28})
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
        Me.XrNaqdyPrivateCaption.Name = "XrNaqdyPrivateCaption"
        Me.XrNaqdyPrivateCaption.Weight = 1.0R
        Me.XrNaqdyPrivateCaption.Text = "نقدي خاص"
        Me.XrSumNaqdyPrivate.Name = "XrSumNaqdyPrivate"
        Me.XrSumNaqdyPrivate.Weight = 1.0R
        Me.XrSumNaqdyPrivate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TxtSumNaqdyPrivate")})
        Me.XrAjelPrivateCaption.Name = "XrAjelPrivateCaption"
        Me.XrAjelPrivateCaption.Weight = 1.0R
        Me.XrAjelPrivateCaption.Text = "آجل خاص"
        Me.XrSumAjelPrivate.Name = "XrSumAjelPrivate"
        Me.XrSumAjelPrivate.Weight = 1.0R
        Me.XrSumAjelPrivate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TxtSumAjelPrivate")})
        Me.XrNaqdyCompanyCaption.Name = "XrNaqdyCompanyCaption"
        Me.XrNaqdyCompanyCaption.Weight = 1.0R
        Me.XrNaqdyCompanyCaption.Text = "نقدي شركات"
        Me.XrSumNaqdyCompany.Name = "XrSumNaqdyCompany"
        Me.XrSumNaqdyCompany.Weight = 1.0R
        Me.XrSumNaqdyCompany.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TxtSumNaqdyCompany")})
        Me.XrAjelCompanyCaption.Name = "XrAjelCompanyCaption"
        Me.XrAjelCompanyCaption.Weight = 1.0R
        Me.XrAjelCompanyCaption.Text = "آجل شركات"
        Me.XrSumAjelCompany.Name = "XrSumAjelCompany"
        Me.XrSumAjelCompany.Weight = 1.0R
        Me.XrSumAjelCompany.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TxtSumAjelCompany")})
        Me.XrSumAllCaption.Name = "XrSumAllCaption"
        Me.XrSumAllCaption.Weight = 1.0R
        Me.XrSumAllCaption.Text = "الإجمالي"
        Me.XrSumAll.Name = "XrSumAll"
        Me.XrSumAll.Weight = 1.0R
        Me.XrSumAll.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SumAll")})
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrNaqdyPrivateCaption, Me.XrSumNaqdyPrivate, Me.XrAjelPrivateCaption, Me.XrSumAjelPrivate, Me.XrNaqdyCompanyCaption, Me.XrSumNaqdyCompany, Me.XrAjelCompanyCaption, Me.XrSumAjelCompany, Me.XrSumAllCaption, Me.XrSumAll})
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
        Me.TxtSumNaqdyPrivate.Name = "TxtSumNaqdyPrivate"
        Me.TxtSumNaqdyPrivate.Description = "TxtSumNaqdyPrivate"
        Me.TxtSumNaqdyPrivate.Visible = False
        Me.TxtSumNaqdyPrivate.AllowNull = True
        Me.TxtSumAjelPrivate.Name = "TxtSumAjelPrivate"
        Me.TxtSumAjelPrivate.Description = "TxtSumAjelPrivate"
        Me.TxtSumAjelPrivate.Visible = False
        Me.TxtSumAjelPrivate.AllowNull = True
        Me.TxtSumNaqdyCompany.Name = "TxtSumNaqdyCompany"
        Me.TxtSumNaqdyCompany.Description = "TxtSumNaqdyCompany"
        Me.TxtSumNaqdyCompany.Visible = False
        Me.TxtSumNaqdyCompany.AllowNull = True
        Me.TxtSumAjelCompany.Name = "TxtSumAjelCompany"
        Me.TxtSumAjelCompany.Description = "TxtSumAjelCompany"
        Me.TxtSumAjelCompany.Visible = False
        Me.TxtSumAjelCompany.AllowNull = True
        Me.SumAll.Name = "SumAll"
        Me.SumAll.Description = "SumAll"
        Me.SumAll.Visible = False
        Me.SumAll.AllowNull = True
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
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.PageHeader, Me.Detail, Me.ReportFooter, Me.PageFooter})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FromDate, Me.ToDate, Me.TxtSumNaqdyPrivate, Me.TxtSumAjelPrivate, Me.TxtSumNaqdyCompany, Me.TxtSumAjelCompany, Me.SumAll, Me.titel2, Me.name1, Me.name2, Me.address, Me.UserName})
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
    Friend WithEvents XrHeadCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell11 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell13 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableDetail As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell16 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell17 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell18 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell19 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell20 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell21 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell22 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell23 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell24 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell25 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell26 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell27 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell28 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableSum As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrNaqdyPrivateCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumNaqdyPrivate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrAjelPrivateCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumAjelPrivate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrNaqdyCompanyCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumNaqdyCompany As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrAjelCompanyCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumAjelCompany As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumAllCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumAll As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabelUser As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FromDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ToDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TxtSumNaqdyPrivate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TxtSumAjelPrivate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TxtSumNaqdyCompany As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TxtSumAjelCompany As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SumAll As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents titel2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents name1 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents name2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents address As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
End Class
