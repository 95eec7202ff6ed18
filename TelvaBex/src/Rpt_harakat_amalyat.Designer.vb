<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Rpt_harakat_amalyat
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
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTableHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrHeadCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableDetail = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell13 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell16 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell17 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell18 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell19 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell20 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableSum = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSumCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabelUser = New DevExpress.XtraReports.UI.XRLabel()
        Me.SumTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(786.0!, 26.0!)
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabel1.Text = "سجل حركة العمليات"
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1})
        Me.ReportHeader.HeightF = 72.0!
        Me.ReportHeader.Name = "ReportHeader"
        Me.XrHeadCell1.Name = "XrHeadCell1"
        Me.XrHeadCell1.Weight = 1.0R
        Me.XrHeadCell1.Text = "التاريخ"
        Me.XrTableCell10.Name = "XrTableCell10"
        Me.XrTableCell10.Weight = 1.0R
        Me.XrTableCell10.Text = "رقم العملية"
        Me.XrHeadCell3.Name = "XrHeadCell3"
        Me.XrHeadCell3.Weight = 1.0R
        Me.XrHeadCell3.Text = "اسم الحالة"
        Me.XrHeadCell4.Name = "XrHeadCell4"
        Me.XrHeadCell4.Weight = 1.0R
        Me.XrHeadCell4.Text = "اسم القسم"
        Me.XrHeadCell5.Name = "XrHeadCell5"
        Me.XrHeadCell5.Weight = 1.0R
        Me.XrHeadCell5.Text = "اسم الطبيب"
        Me.XrHeadCell6.Name = "XrHeadCell6"
        Me.XrHeadCell6.Weight = 1.0R
        Me.XrHeadCell6.Text = "شركة التأمين"
        Me.XrHeadCell7.Name = "XrHeadCell7"
        Me.XrHeadCell7.Weight = 1.0R
        Me.XrHeadCell7.Text = "اسم الخدمة"
        Me.XrHeadCell8.Name = "XrHeadCell8"
        Me.XrHeadCell8.Weight = 1.0R
        Me.XrHeadCell8.Text = "الصفة"
        Me.XrHeadCell9.Name = "XrHeadCell9"
        Me.XrHeadCell9.Weight = 1.0R
        Me.XrHeadCell9.Text = "القيمة"
        Me.XrHeadCell10.Name = "XrHeadCell10"
        Me.XrHeadCell10.Weight = 1.0R
        Me.XrHeadCell10.Text = "اسم المستخدم"
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrHeadCell1, Me.XrTableCell10, Me.XrHeadCell3, Me.XrHeadCell4, Me.XrHeadCell5, Me.XrHeadCell6, Me.XrHeadCell7, Me.XrHeadCell8, Me.XrHeadCell9, Me.XrHeadCell10})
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
        Me.XrCell11.Name = "XrCell11"
        Me.XrCell11.Weight = 1.0R
        Me.XrCell11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SaveDate]")})
        Me.XrCell12.Name = "XrCell12"
        Me.XrCell12.Weight = 1.0R
        Me.XrCell12.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AmalyaNo]")})
        Me.XrCell13.Name = "XrCell13"
        Me.XrCell13.Weight = 1.0R
        Me.XrCell13.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SickName]")})
        Me.XrCell14.Name = "XrCell14"
        Me.XrCell14.Weight = 1.0R
        Me.XrCell14.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EiadaName]")})
        Me.XrCell15.Name = "XrCell15"
        Me.XrCell15.Weight = 1.0R
        Me.XrCell15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocName]")})
        Me.XrCell16.Name = "XrCell16"
        Me.XrCell16.Weight = 1.0R
        Me.XrCell16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ComName]")})
        Me.XrCell17.Name = "XrCell17"
        Me.XrCell17.Weight = 1.0R
        Me.XrCell17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        Me.XrCell18.Name = "XrCell18"
        Me.XrCell18.Weight = 1.0R
        Me.XrCell18.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocType]")})
        Me.XrCell19.Name = "XrCell19"
        Me.XrCell19.Weight = 1.0R
        Me.XrCell19.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocAlqema]")})
        Me.XrCell20.Name = "XrCell20"
        Me.XrCell20.Weight = 1.0R
        Me.XrCell20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SaveUserName]")})
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell11, Me.XrCell12, Me.XrCell13, Me.XrCell14, Me.XrCell15, Me.XrCell16, Me.XrCell17, Me.XrCell18, Me.XrCell19, Me.XrCell20})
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
        Me.XrSumCaption.Name = "XrSumCaption"
        Me.XrSumCaption.Weight = 1.0R
        Me.XrSumCaption.Text = "الإجمالي"
        Me.XrSumTotal.Name = "XrSumTotal"
        Me.XrSumTotal.Weight = 1.0R
        Me.XrSumTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SumTotal")})
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSumCaption, Me.XrSumTotal})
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
        Me.SumTotal.Name = "SumTotal"
        Me.SumTotal.Description = "SumTotal"
        Me.SumTotal.Visible = False
        Me.SumTotal.AllowNull = True
        Me.UserName.Name = "UserName"
        Me.UserName.Description = "UserName"
        Me.UserName.Visible = False
        Me.UserName.AllowNull = True
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.PageHeader, Me.Detail, Me.ReportFooter, Me.PageFooter})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.SumTotal, Me.UserName})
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
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrHeadCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell8 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableDetail As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCell11 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell13 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell16 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell17 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell18 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell19 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell20 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableSum As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrSumCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabelUser As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SumTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
End Class
