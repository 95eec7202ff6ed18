<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptShiftGridReport
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the XtraReport Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the XtraReport Designer
    'It can be modified using the XtraReport Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrSectionTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrDataTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrDataRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell13 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell16 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell17 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrFooter = New DevExpress.XtraReports.UI.XRLabel()
        CType(Me.XrDataTable, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrSectionTitle})
        Me.GroupHeader1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("SectionTitle", DevExpress.XtraReports.UI.XRColumnSortOrder.None)})
        Me.GroupHeader1.HeightF = 28.0!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatEveryPage = True
        Me.GroupHeader1.StylePriority.UseTextAlignment = False
        Me.GroupHeader1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrSectionTitle
        '
        Me.XrSectionTitle.BackColor = System.Drawing.Color.Gainsboro
        Me.XrSectionTitle.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SectionTitle]")})
        Me.XrSectionTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSectionTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.XrSectionTitle.Multiline = True
        Me.XrSectionTitle.Name = "XrSectionTitle"
        Me.XrSectionTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrSectionTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSectionTitle.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrSectionTitle.StylePriority.UseBackColor = False
        Me.XrSectionTitle.StylePriority.UseFont = False
        Me.XrSectionTitle.StylePriority.UseTextAlignment = False
        Me.XrSectionTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrDataTable})
        Me.Detail.HeightF = 24.0!
        Me.Detail.Name = "Detail"
        Me.Detail.StylePriority.UseTextAlignment = False
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'XrDataTable
        '
        Me.XrDataTable.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrDataTable.Font = New DevExpress.Drawing.DXFont("Tahoma", 6.7!)
        Me.XrDataTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrDataTable.Name = "XrDataTable"
        Me.XrDataTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrDataRow})
        Me.XrDataTable.SizeF = New System.Drawing.SizeF(1129.0!, 24.0!)
        Me.XrDataTable.StylePriority.UseBorders = False
        Me.XrDataTable.StylePriority.UseFont = False
        Me.XrDataTable.StylePriority.UseTextAlignment = False
        Me.XrDataTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrDataRow
        '
        Me.XrDataRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell0, Me.XrCell1, Me.XrCell2, Me.XrCell3, Me.XrCell4, Me.XrCell5, Me.XrCell6, Me.XrCell7, Me.XrCell8, Me.XrCell9, Me.XrCell10, Me.XrCell11, Me.XrCell12, Me.XrCell13, Me.XrCell14, Me.XrCell15, Me.XrCell16, Me.XrCell17})
        Me.XrDataRow.Name = "XrDataRow"
        Me.XrDataRow.StylePriority.UseTextAlignment = False
        Me.XrDataRow.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrDataRow.Weight = 1.0R
        '
        'XrCell0
        '
        Me.XrCell0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCell0.Multiline = True
        Me.XrCell0.Name = "XrCell0"
        Me.XrCell0.StylePriority.UseTextAlignment = False
        Me.XrCell0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell0.Weight = 1.0R
        '
        'XrCell1
        '
        Me.XrCell1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCell1.Multiline = True
        Me.XrCell1.Name = "XrCell1"
        Me.XrCell1.StylePriority.UseTextAlignment = False
        Me.XrCell1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell1.Weight = 1.0R
        '
        'XrCell2
        '
        Me.XrCell2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCell2.Multiline = True
        Me.XrCell2.Name = "XrCell2"
        Me.XrCell2.StylePriority.UseTextAlignment = False
        Me.XrCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell2.Weight = 1.0R
        '
        'XrCell3
        '
        Me.XrCell3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCell3.Multiline = True
        Me.XrCell3.Name = "XrCell3"
        Me.XrCell3.StylePriority.UseTextAlignment = False
        Me.XrCell3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell3.Weight = 1.0R
        '
        'XrCell4
        '
        Me.XrCell4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCell4.Multiline = True
        Me.XrCell4.Name = "XrCell4"
        Me.XrCell4.StylePriority.UseTextAlignment = False
        Me.XrCell4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell4.Weight = 1.0R
        '
        'XrCell5
        '
        Me.XrCell5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCell5.Multiline = True
        Me.XrCell5.Name = "XrCell5"
        Me.XrCell5.StylePriority.UseTextAlignment = False
        Me.XrCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell5.Weight = 1.0R
        '
        'XrCell6
        '
        Me.XrCell6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCell6.Multiline = True
        Me.XrCell6.Name = "XrCell6"
        Me.XrCell6.StylePriority.UseTextAlignment = False
        Me.XrCell6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell6.Weight = 1.0R
        '
        'XrCell7
        '
        Me.XrCell7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCell7.Multiline = True
        Me.XrCell7.Name = "XrCell7"
        Me.XrCell7.StylePriority.UseTextAlignment = False
        Me.XrCell7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell7.Weight = 1.0R
        '
        'XrCell8
        '
        Me.XrCell8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C8]")})
        Me.XrCell8.Multiline = True
        Me.XrCell8.Name = "XrCell8"
        Me.XrCell8.StylePriority.UseTextAlignment = False
        Me.XrCell8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell8.Weight = 1.0R
        '
        'XrCell9
        '
        Me.XrCell9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C9]")})
        Me.XrCell9.Multiline = True
        Me.XrCell9.Name = "XrCell9"
        Me.XrCell9.StylePriority.UseTextAlignment = False
        Me.XrCell9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell9.Weight = 1.0R
        '
        'XrCell10
        '
        Me.XrCell10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C10]")})
        Me.XrCell10.Multiline = True
        Me.XrCell10.Name = "XrCell10"
        Me.XrCell10.StylePriority.UseTextAlignment = False
        Me.XrCell10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell10.Weight = 1.0R
        '
        'XrCell11
        '
        Me.XrCell11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C11]")})
        Me.XrCell11.Multiline = True
        Me.XrCell11.Name = "XrCell11"
        Me.XrCell11.StylePriority.UseTextAlignment = False
        Me.XrCell11.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell11.Weight = 1.0R
        '
        'XrCell12
        '
        Me.XrCell12.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C12]")})
        Me.XrCell12.Multiline = True
        Me.XrCell12.Name = "XrCell12"
        Me.XrCell12.StylePriority.UseTextAlignment = False
        Me.XrCell12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell12.Weight = 1.0R
        '
        'XrCell13
        '
        Me.XrCell13.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C13]")})
        Me.XrCell13.Multiline = True
        Me.XrCell13.Name = "XrCell13"
        Me.XrCell13.StylePriority.UseTextAlignment = False
        Me.XrCell13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell13.Weight = 1.0R
        '
        'XrCell14
        '
        Me.XrCell14.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C14]")})
        Me.XrCell14.Multiline = True
        Me.XrCell14.Name = "XrCell14"
        Me.XrCell14.StylePriority.UseTextAlignment = False
        Me.XrCell14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell14.Weight = 1.0R
        '
        'XrCell15
        '
        Me.XrCell15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C15]")})
        Me.XrCell15.Multiline = True
        Me.XrCell15.Name = "XrCell15"
        Me.XrCell15.StylePriority.UseTextAlignment = False
        Me.XrCell15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell15.Weight = 1.0R
        '
        'XrCell16
        '
        Me.XrCell16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C16]")})
        Me.XrCell16.Multiline = True
        Me.XrCell16.Name = "XrCell16"
        Me.XrCell16.StylePriority.UseTextAlignment = False
        Me.XrCell16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell16.Weight = 1.0R
        '
        'XrCell17
        '
        Me.XrCell17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C17]")})
        Me.XrCell17.Multiline = True
        Me.XrCell17.Name = "XrCell17"
        Me.XrCell17.StylePriority.UseTextAlignment = False
        Me.XrCell17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell17.Weight = 1.0R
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
        'RptShiftGridReport
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.GroupHeader1, Me.Detail, Me.ReportFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 827
        Me.PageWidth = 1169
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me.XrDataTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrSectionTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrDataTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrDataRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCell0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell8 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell11 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell13 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell16 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell17 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrFooter As DevExpress.XtraReports.UI.XRLabel
End Class
