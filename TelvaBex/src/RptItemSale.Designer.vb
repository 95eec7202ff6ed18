<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptItemSale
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
        Me.XrLabelTitel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelPeriod = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTableHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrHeadCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableDetail = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableSum = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSumCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell31 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_pay = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabelUser = New DevExpress.XtraReports.UI.XRLabel()
        Me.FromDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ToDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.RptTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(786.0!, 26.0!)
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabel1.Text = "تقرير مبيعات الأصناف"
        Me.XrLabelTitel.Name = "XrLabelTitel"
        Me.XrLabelTitel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 28.0!)
        Me.XrLabelTitel.SizeF = New System.Drawing.SizeF(786.0!, 20.0!)
        Me.XrLabelTitel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabelTitel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelTitel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?RptTitel")})
        Me.XrLabelPeriod.Name = "XrLabelPeriod"
        Me.XrLabelPeriod.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 50.0!)
        Me.XrLabelPeriod.SizeF = New System.Drawing.SizeF(786.0!, 20.0!)
        Me.XrLabelPeriod.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabelPeriod.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelPeriod.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Concat(FormatString('{0:yyyy-MM-dd}', ?FromDate), ' - ', FormatString('{0:yyyy-MM-dd}', ?ToDate))")})
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1, Me.XrLabelTitel, Me.XrLabelPeriod})
        Me.ReportHeader.HeightF = 72.0!
        Me.ReportHeader.Name = "ReportHeader"
        Me.XrHeadCell1.Name = "XrHeadCell1"
        Me.XrHeadCell1.Weight = 1.0R
        Me.XrHeadCell1.Text = "رقم الصنف"
        Me.XrHeadCell2.Name = "XrHeadCell2"
        Me.XrHeadCell2.Weight = 1.0R
        Me.XrHeadCell2.Text = "اسم الصنف"
        Me.XrHeadCell3.Name = "XrHeadCell3"
        Me.XrHeadCell3.Weight = 1.0R
        Me.XrHeadCell3.Text = "الوحدة"
        Me.XrHeadCell4.Name = "XrHeadCell4"
        Me.XrHeadCell4.Weight = 1.0R
        Me.XrHeadCell4.Text = "الكمية"
        Me.XrHeadCell5.Name = "XrHeadCell5"
        Me.XrHeadCell5.Weight = 1.0R
        Me.XrHeadCell5.Text = "القيمة"
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrHeadCell1, Me.XrHeadCell2, Me.XrHeadCell3, Me.XrHeadCell4, Me.XrHeadCell5})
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
        Me.XrCell6.Name = "XrCell6"
        Me.XrCell6.Weight = 1.0R
        Me.XrCell6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemID]")})
        Me.XrCell7.Name = "XrCell7"
        Me.XrCell7.Weight = 1.0R
        Me.XrCell7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        Me.XrCell8.Name = "XrCell8"
        Me.XrCell8.Weight = 1.0R
        Me.XrCell8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitName]")})
        Me.XrTableCell10.Name = "XrTableCell10"
        Me.XrTableCell10.Weight = 1.0R
        Me.XrTableCell10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SoldKmia]")})
        Me.XrCell10.Name = "XrCell10"
        Me.XrCell10.Weight = 1.0R
        Me.XrCell10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sum]")})
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell6, Me.XrCell7, Me.XrCell8, Me.XrTableCell10, Me.XrCell10})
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
        Me.XrTableCell31.Name = "XrTableCell31"
        Me.XrTableCell31.Weight = 1.0R
        Me.XrTableCell31.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum(ToFloat([SoldKmia]))")})
        Me.Xr_sum_pay.Name = "Xr_sum_pay"
        Me.Xr_sum_pay.Weight = 1.0R
        Me.Xr_sum_pay.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum(ToDecimal([Sum]))")})
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSumCaption, Me.XrTableCell31, Me.Xr_sum_pay})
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
        Me.RptTitel.Name = "RptTitel"
        Me.RptTitel.Description = "RptTitel"
        Me.RptTitel.Visible = False
        Me.RptTitel.AllowNull = True
        Me.UserName.Name = "UserName"
        Me.UserName.Description = "UserName"
        Me.UserName.Visible = False
        Me.UserName.AllowNull = True
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.PageHeader, Me.Detail, Me.ReportFooter, Me.PageFooter})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FromDate, Me.ToDate, Me.RptTitel, Me.UserName})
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
    Friend WithEvents XrLabelTitel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelPeriod As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrHeadCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableDetail As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell8 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableSum As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrSumCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell31 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_pay As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabelUser As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FromDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ToDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents RptTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
End Class
