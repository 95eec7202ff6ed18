<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Rpt_harakat_khedma_group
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
        Me.XrTableHeader = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrHeadCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrHeadCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableDetail = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrLabelGroup = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTableSum = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrKmiaCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumKmia = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTotalCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrAlkhasmCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumAlkhasm = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabelUser = New DevExpress.XtraReports.UI.XRLabel()
        Me.SumTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SumKmia = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SumAlkhasm = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.titel = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(786.0!, 26.0!)
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabel1.Text = "تقرير حركة الخدمات المجمع"
        Me.XrLabelTitel.Name = "XrLabelTitel"
        Me.XrLabelTitel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 28.0!)
        Me.XrLabelTitel.SizeF = New System.Drawing.SizeF(786.0!, 20.0!)
        Me.XrLabelTitel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabelTitel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabelTitel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?titel")})
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1, Me.XrLabelTitel})
        Me.ReportHeader.HeightF = 72.0!
        Me.ReportHeader.Name = "ReportHeader"
        Me.XrHeadCell1.Name = "XrHeadCell1"
        Me.XrHeadCell1.Weight = 1.0R
        Me.XrHeadCell1.Text = "اسم الخدمة"
        Me.XrHeadCell2.Name = "XrHeadCell2"
        Me.XrHeadCell2.Weight = 1.0R
        Me.XrHeadCell2.Text = "العدد"
        Me.XrHeadCell3.Name = "XrHeadCell3"
        Me.XrHeadCell3.Weight = 1.0R
        Me.XrHeadCell3.Text = "الإجمالي"
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrHeadCell1, Me.XrHeadCell2, Me.XrHeadCell3})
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
        Me.XrCell4.Name = "XrCell4"
        Me.XrCell4.Weight = 1.0R
        Me.XrCell4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        Me.XrCell5.Name = "XrCell5"
        Me.XrCell5.Weight = 1.0R
        Me.XrCell5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Kmia]")})
        Me.XrTableCell11.Name = "XrTableCell11"
        Me.XrTableCell11.Weight = 1.0R
        Me.XrTableCell11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[sum]")})
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell4, Me.XrCell5, Me.XrTableCell11})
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
        Me.GroupHeader1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("ItemName", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.XrLabelGroup.Name = "XrLabelGroup"
        Me.XrLabelGroup.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        Me.XrLabelGroup.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelGroup.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.XrLabelGroup.SizeF = New System.Drawing.SizeF(786.0!, 24.0!)
        Me.GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabelGroup})
        Me.GroupHeader1.HeightF = 24.0!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.XrKmiaCaption.Name = "XrKmiaCaption"
        Me.XrKmiaCaption.Weight = 1.0R
        Me.XrKmiaCaption.Text = "العدد"
        Me.XrSumKmia.Name = "XrSumKmia"
        Me.XrSumKmia.Weight = 1.0R
        Me.XrSumKmia.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SumKmia")})
        Me.XrTotalCaption.Name = "XrTotalCaption"
        Me.XrTotalCaption.Weight = 1.0R
        Me.XrTotalCaption.Text = "الإجمالي"
        Me.XrSumTotal.Name = "XrSumTotal"
        Me.XrSumTotal.Weight = 1.0R
        Me.XrSumTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SumTotal")})
        Me.XrAlkhasmCaption.Name = "XrAlkhasmCaption"
        Me.XrAlkhasmCaption.Weight = 1.0R
        Me.XrAlkhasmCaption.Text = "الخصم"
        Me.XrSumAlkhasm.Name = "XrSumAlkhasm"
        Me.XrSumAlkhasm.Weight = 1.0R
        Me.XrSumAlkhasm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SumAlkhasm")})
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrKmiaCaption, Me.XrSumKmia, Me.XrTotalCaption, Me.XrSumTotal, Me.XrAlkhasmCaption, Me.XrSumAlkhasm})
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
        Me.SumKmia.Name = "SumKmia"
        Me.SumKmia.Description = "SumKmia"
        Me.SumKmia.Visible = False
        Me.SumKmia.AllowNull = True
        Me.SumAlkhasm.Name = "SumAlkhasm"
        Me.SumAlkhasm.Description = "SumAlkhasm"
        Me.SumAlkhasm.Visible = False
        Me.SumAlkhasm.AllowNull = True
        Me.UserName.Name = "UserName"
        Me.UserName.Description = "UserName"
        Me.UserName.Visible = False
        Me.UserName.AllowNull = True
        Me.titel.Name = "titel"
        Me.titel.Description = "titel"
        Me.titel.Visible = False
        Me.titel.AllowNull = True
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.PageHeader, Me.GroupHeader1, Me.Detail, Me.ReportFooter, Me.PageFooter})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.SumTotal, Me.SumKmia, Me.SumAlkhasm, Me.UserName, Me.titel})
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
    Friend WithEvents XrTableHeader As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrHeadCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrHeadCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableDetail As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell11 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrLabelGroup As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableSum As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrKmiaCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumKmia As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTotalCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrAlkhasmCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumAlkhasm As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabelUser As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SumTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SumKmia As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SumAlkhasm As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents titel As DevExpress.XtraReports.Parameters.Parameter
End Class
