<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptMakhzonHarakaGroup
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
        Me.XrLabelPeriod = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTableHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrHeadCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableDetail = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell26 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableSum = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSumCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell31 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell35 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabelUser = New DevExpress.XtraReports.UI.XRLabel()
        Me.FromDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ToDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(786.0!, 26.0!)
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabel1.Text = "تقرير حركة المخزون المجمعة"
        Me.XrLabelPeriod.Name = "XrLabelPeriod"
        Me.XrLabelPeriod.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 28.0!)
        Me.XrLabelPeriod.SizeF = New System.Drawing.SizeF(786.0!, 20.0!)
        Me.XrLabelPeriod.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabelPeriod.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelPeriod.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Concat(FormatString('{0:yyyy-MM-dd}', ?FromDate), ' - ', FormatString('{0:yyyy-MM-dd}', ?ToDate))")})
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1, Me.XrLabelPeriod})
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
        Me.XrHeadCell3.Text = "الوارد"
        Me.XrHeadCell4.Name = "XrHeadCell4"
        Me.XrHeadCell4.Weight = 1.0R
        Me.XrHeadCell4.Text = "المنصرف"
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrHeadCell1, Me.XrHeadCell2, Me.XrHeadCell3, Me.XrHeadCell4})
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
        Me.XrCell5.Name = "XrCell5"
        Me.XrCell5.Weight = 1.0R
        Me.XrCell5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemID]")})
        Me.XrCell6.Name = "XrCell6"
        Me.XrCell6.Weight = 1.0R
        Me.XrCell6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        Me.XrTableCell10.Name = "XrTableCell10"
        Me.XrTableCell10.Weight = 1.0R
        Me.XrTableCell10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[sum_KmiaShra]")})
        Me.XrTableCell26.Name = "XrTableCell26"
        Me.XrTableCell26.Weight = 1.0R
        Me.XrTableCell26.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[sum_KmiaPay]")})
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell5, Me.XrCell6, Me.XrTableCell10, Me.XrTableCell26})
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
        Me.XrTableCell31.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum(ToFloat([sum_KmiaShra]))")})
        Me.XrTableCell35.Name = "XrTableCell35"
        Me.XrTableCell35.Weight = 1.0R
        Me.XrTableCell35.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum(ToFloat([sum_KmiaPay]))")})
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSumCaption, Me.XrTableCell31, Me.XrTableCell35})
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
        Me.UserName.Name = "UserName"
        Me.UserName.Description = "UserName"
        Me.UserName.Visible = False
        Me.UserName.AllowNull = True
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.PageHeader, Me.Detail, Me.ReportFooter, Me.PageFooter})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FromDate, Me.ToDate, Me.UserName})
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
    Friend WithEvents XrLabelPeriod As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrHeadCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableDetail As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell26 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableSum As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrSumCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell31 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell35 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabelUser As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FromDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ToDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
End Class
