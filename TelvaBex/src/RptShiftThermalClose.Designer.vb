Imports DevExpress.XtraReports

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptShiftThermalClose
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose method to clean up component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the XtraReports designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the XtraReports designer
    'It can be modified using the XtraReports designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim XrWatermark3 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrFooter = New DevExpress.XtraReports.UI.XRLabel()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 5.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 5.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTitle, Me.XrInfo})
        Me.ReportHeader.HeightF = 105.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrTitle
        '
        Me.XrTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTitle.Multiline = True
        Me.XrTitle.Name = "XrTitle"
        Me.XrTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrTitle.SizeF = New System.Drawing.SizeF(273.0!, 24.0!)
        Me.XrTitle.StylePriority.UseFont = False
        Me.XrTitle.StylePriority.UseTextAlignment = False
        Me.XrTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrInfo
        '
        Me.XrInfo.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.XrInfo.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 28.0!)
        Me.XrInfo.Multiline = True
        Me.XrInfo.Name = "XrInfo"
        Me.XrInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrInfo.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfo.SizeF = New System.Drawing.SizeF(273.0!, 72.0!)
        Me.XrInfo.StylePriority.UseFont = False
        Me.XrInfo.StylePriority.UseTextAlignment = False
        Me.XrInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable1})
        Me.Detail.HeightF = 23.0!
        Me.Detail.Name = "Detail"
        '
        'XrTable1
        '
        Me.XrTable1.LocationFloat = New DevExpress.Utils.PointFloat(7.629395E-06!, 0.0!)
        Me.XrTable1.Name = "XrTable1"
        Me.XrTable1.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow1})
        Me.XrTable1.SizeF = New System.Drawing.SizeF(273.0!, 23.0!)
        Me.XrTable1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrTableRow1
        '
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCaption, Me.XrValue})
        Me.XrTableRow1.Name = "XrTableRow1"
        Me.XrTableRow1.StylePriority.UseTextAlignment = False
        Me.XrTableRow1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableRow1.Weight = 1.0R
        '
        'XrCaption
        '
        Me.XrCaption.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Bayan]")})
        Me.XrCaption.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrCaption.Multiline = True
        Me.XrCaption.Name = "XrCaption"
        Me.XrCaption.StylePriority.UseFont = False
        Me.XrCaption.StylePriority.UseTextAlignment = False
        Me.XrCaption.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrCaption.Weight = 290.20534885880819R
        '
        'XrValue
        '
        Me.XrValue.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Qema]")})
        Me.XrValue.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrValue.Multiline = True
        Me.XrValue.Name = "XrValue"
        Me.XrValue.StylePriority.UseFont = False
        Me.XrValue.StylePriority.UseTextAlignment = False
        Me.XrValue.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrValue.Weight = 160.71133648292861R
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrFooter})
        Me.ReportFooter.HeightF = 92.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrFooter
        '
        Me.XrFooter.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.XrFooter.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.00001!)
        Me.XrFooter.Multiline = True
        Me.XrFooter.Name = "XrFooter"
        Me.XrFooter.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFooter.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrFooter.SizeF = New System.Drawing.SizeF(273.0!, 78.00004!)
        Me.XrFooter.StylePriority.UseFont = False
        Me.XrFooter.StylePriority.UseTextAlignment = False
        Me.XrFooter.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'RptShiftThermalClose
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.Detail, Me.ReportFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!)
        Me.Margins = New DevExpress.Drawing.DXMargins(5.0!, 5.0!, 5.0!, 5.0!)
        Me.PageHeight = 1200
        Me.PageWidth = 283
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.Version = "24.2"
        XrWatermark3.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark3})
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrTable1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrFooter As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrValue As DevExpress.XtraReports.UI.XRTableCell
End Class
