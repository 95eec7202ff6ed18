<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptFinancialStatementsPackage
    Inherits DevExpress.XtraReports.UI.XtraReport

    'مطلوب من "مصمم التقارير"
    Private components As System.ComponentModel.IContainer = Nothing

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'مطلوب من "مصمم التقارير"
    'يمكن تعديله باستخدام "مصمم التقارير".
    'لا تُعدّله باستخدام المحرر البرمجي.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim XrWatermark3 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.LblCompany = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblPeriod = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblFramework = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblStatus = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblCompanyInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblBalance = New DevExpress.XtraReports.UI.XRLabel()
        Me.SectionHeader = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.LblSection = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.HeaderTable = New DevExpress.XtraReports.UI.XRTable()
        Me.HeaderRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.HeaderLine = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderNote = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderCurrent = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderComparative = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.DetailTable = New DevExpress.XtraReports.UI.XRTable()
        Me.DetailRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CellLine = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellNote = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellCurrent = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellComparative = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.LblFooter = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageInfo = New DevExpress.XtraReports.UI.XRPageInfo()
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 25.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 25.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblCompany, Me.LblCompanyInfo, Me.LblTitle, Me.LblPeriod, Me.LblFramework, Me.LblStatus, Me.LblBalance})
        Me.ReportHeader.HeightF = 125.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'LblCompany
        '
        Me.LblCompany.Font = New DevExpress.Drawing.DXFont("Segoe UI", 13.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCompany.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.LblCompany.Name = "LblCompany"
        Me.LblCompany.SizeF = New System.Drawing.SizeF(1119.0!, 25.0!)
        Me.LblCompany.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblTitle
        '
        Me.LblTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 18.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 27.0!)
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.SizeF = New System.Drawing.SizeF(1119.0!, 35.0!)
        Me.LblTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblPeriod
        '
        Me.LblPeriod.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.LblPeriod.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 64.0!)
        Me.LblPeriod.Name = "LblPeriod"
        Me.LblPeriod.SizeF = New System.Drawing.SizeF(1119.0!, 20.0!)
        Me.LblPeriod.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblFramework
        '
        Me.LblFramework.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.LblFramework.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 86.0!)
        Me.LblFramework.Name = "LblFramework"
        Me.LblFramework.SizeF = New System.Drawing.SizeF(1119.0!, 20.0!)
        Me.LblFramework.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblStatus
        '
        Me.LblStatus.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblStatus.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 107.0!)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.SizeF = New System.Drawing.SizeF(1119.0!, 18.0!)
        Me.LblStatus.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblCompanyInfo
        '
        Me.LblCompanyInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.5!)
        Me.LblCompanyInfo.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 25.0!)
        Me.LblCompanyInfo.Name = "LblCompanyInfo"
        Me.LblCompanyInfo.SizeF = New System.Drawing.SizeF(1119.0!, 0.0!)
        Me.LblCompanyInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblCompanyInfo.Visible = False
        '
        'LblBalance
        '
        Me.LblBalance.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblBalance.ForeColor = System.Drawing.Color.Firebrick
        Me.LblBalance.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 127.0!)
        Me.LblBalance.Name = "LblBalance"
        Me.LblBalance.SizeF = New System.Drawing.SizeF(1119.0!, 0.0!)
        Me.LblBalance.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblBalance.Visible = False
        '
        'SectionHeader
        '
        Me.SectionHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblSection})
        Me.SectionHeader.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("SectionOrder", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.SectionHeader.HeightF = 34.0!
        Me.SectionHeader.KeepTogether = True
        Me.SectionHeader.Name = "SectionHeader"
        Me.SectionHeader.RepeatEveryPage = False
        '
        'LblSection
        '
        Me.LblSection.BackColor = System.Drawing.Color.FromArgb(CType(CType(42, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(122, Byte), Integer))
        Me.LblSection.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SectionTitle]")})
        Me.LblSection.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSection.ForeColor = System.Drawing.Color.White
        Me.LblSection.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 5.0!)
        Me.LblSection.Name = "LblSection"
        Me.LblSection.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.LblSection.SizeF = New System.Drawing.SizeF(1119.0!, 29.0!)
        Me.LblSection.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.HeaderTable})
        Me.PageHeader.HeightF = 28.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'HeaderTable
        '
        Me.HeaderTable.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.HeaderTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.HeaderTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.HeaderTable.Name = "HeaderTable"
        Me.HeaderTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.HeaderRow})
        Me.HeaderTable.SizeF = New System.Drawing.SizeF(1119.0!, 28.0!)
        '
        'HeaderRow
        '
        Me.HeaderRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.HeaderLine, Me.HeaderNote, Me.HeaderCurrent, Me.HeaderComparative})
        Me.HeaderRow.Name = "HeaderRow"
        Me.HeaderRow.Weight = 1.0R
        '
        'HeaderLine
        '
        Me.HeaderLine.Name = "HeaderLine"
        Me.HeaderLine.Text = "البيان"
        Me.HeaderLine.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderLine.Weight = 5.0R
        '
        'HeaderNote
        '
        Me.HeaderNote.Name = "HeaderNote"
        Me.HeaderNote.Text = "إيضاح"
        Me.HeaderNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderNote.Weight = 1.0R
        '
        'HeaderCurrent
        '
        Me.HeaderCurrent.Name = "HeaderCurrent"
        Me.HeaderCurrent.Text = "الفترة الحالية"
        Me.HeaderCurrent.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderCurrent.Weight = 2.0R
        '
        'HeaderComparative
        '
        Me.HeaderComparative.Name = "HeaderComparative"
        Me.HeaderComparative.Text = "فترة المقارنة"
        Me.HeaderComparative.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderComparative.Weight = 2.0R
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.DetailTable})
        Me.Detail.HeightF = 25.0!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'DetailTable
        '
        Me.DetailTable.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.DetailTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.DetailTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.DetailTable.Name = "DetailTable"
        Me.DetailTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.DetailRow})
        Me.DetailTable.SizeF = New System.Drawing.SizeF(1119.0!, 25.0!)
        '
        'DetailRow
        '
        Me.DetailRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellLine, Me.CellNote, Me.CellCurrent, Me.CellComparative})
        Me.DetailRow.Name = "DetailRow"
        Me.DetailRow.Weight = 1.0R
        '
        'CellLine
        '
        Me.CellLine.CanGrow = True
        Me.CellLine.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[StatementLine]")})
        Me.CellLine.Name = "CellLine"
        Me.CellLine.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 3, 3, 100.0!)
        Me.CellLine.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.CellLine.Weight = 5.0R
        '
        'CellNote
        '
        Me.CellNote.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NoteCode]")})
        Me.CellNote.Name = "CellNote"
        Me.CellNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellNote.Weight = 1.0R
        '
        'CellCurrent
        '
        Me.CellCurrent.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrentAmount]")})
        Me.CellCurrent.Name = "CellCurrent"
        Me.CellCurrent.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellCurrent.TextFormatString = "{0:#,##0.000;(#,##0.000)}"
        Me.CellCurrent.Weight = 2.0R
        '
        'CellComparative
        '
        Me.CellComparative.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ComparativeAmount]")})
        Me.CellComparative.Name = "CellComparative"
        Me.CellComparative.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellComparative.TextFormatString = "{0:#,##0.000;(#,##0.000)}"
        Me.CellComparative.Weight = 2.0R
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblFooter, Me.PageInfo})
        Me.PageFooter.HeightF = 25.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'LblFooter
        '
        Me.LblFooter.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.5!)
        Me.LblFooter.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.LblFooter.Name = "LblFooter"
        Me.LblFooter.SizeF = New System.Drawing.SizeF(800.0!, 22.0!)
        Me.LblFooter.Text = "أُعد التقرير من منظومة سيلا بالقيمة الأساسية للشركة."
        Me.LblFooter.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'PageInfo
        '
        Me.PageInfo.LocationFloat = New DevExpress.Utils.PointFloat(819.0!, 0.0!)
        Me.PageInfo.Name = "PageInfo"
        Me.PageInfo.SizeF = New System.Drawing.SizeF(300.0!, 22.0!)
        Me.PageInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.PageInfo.TextFormatString = "صفحة {0} من {1}"
        '
        'RptFinancialStatementsPackage
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.SectionHeader, Me.PageHeader, Me.Detail, Me.PageFooter})
        Me.DisplayName = "حزمة القوائم المالية"
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(25.0!, 25.0!, 25.0!, 25.0!)
        Me.PageHeight = 827
        Me.PageWidth = 1169
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        XrWatermark3.Id = "DraftWatermark"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark3})
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents LblCompany As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblPeriod As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblFramework As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblStatus As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblCompanyInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblBalance As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SectionHeader As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents LblSection As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents HeaderTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents HeaderRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents HeaderLine As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderNote As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderCurrent As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderComparative As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents DetailTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents DetailRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents CellLine As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellNote As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellCurrent As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellComparative As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents LblFooter As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageInfo As DevExpress.XtraReports.UI.XRPageInfo
End Class
