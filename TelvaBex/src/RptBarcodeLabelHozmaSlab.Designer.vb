<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptBarcodeLabelHozmaSlab
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose method to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Report Designer
    ' It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim Code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Detail = New DevExpress.XtraReports.UI.DetailBand()
        LblItemName = New DevExpress.XtraReports.UI.XRLabel()
        BarCodeSlab = New DevExpress.XtraReports.UI.XRBarCode()
        LblSlabBarcode = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension = New DevExpress.XtraReports.UI.XRLabel()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        Dpi = 254.0F
        TopMargin.Dpi = 254.0F
        TopMargin.HeightF = 0.0!
        TopMargin.Name = "TopMargin"
        BottomMargin.Dpi = 254.0F
        BottomMargin.HeightF = 0.0!
        BottomMargin.Name = "BottomMargin"
        Detail.Dpi = 254.0F
        Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {LblItemName, BarCodeSlab, LblSlabBarcode, LblDimension})
        Detail.HeightF = 600.0!
        Detail.Name = "Detail"
        Detail.PageBreak = DevExpress.XtraReports.UI.PageBreak.AfterBandExceptLastEntry
        LblItemName.Dpi = 254.0F
        LblItemName.CanGrow = False
        LblItemName.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemDisplayName]")})
        LblItemName.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        LblItemName.LocationFloat = New DevExpress.Utils.PointFloat(40.0!, 20.0!)
        LblItemName.Multiline = True
        LblItemName.Name = "LblItemName"
        LblItemName.Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 0, 0, 254.0F)
        LblItemName.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        LblItemName.SizeF = New System.Drawing.SizeF(920.0!, 80.0!)
        LblItemName.StylePriority.UseFont = False
        LblItemName.StylePriority.UseTextAlignment = False
        LblItemName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        LblItemName.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        LblItemName.WordWrap = True
        BarCodeSlab.Dpi = 254.0F
        BarCodeSlab.AutoModule = True
        BarCodeSlab.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode]")})
        BarCodeSlab.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        BarCodeSlab.LocationFloat = New DevExpress.Utils.PointFloat(80.0!, 120.0!)
        BarCodeSlab.Name = "BarCodeSlab"
        BarCodeSlab.Padding = New DevExpress.XtraPrinting.PaddingInfo(40, 40, 8, 8, 254.0F)
        BarCodeSlab.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        BarCodeSlab.ShowText = False
        BarCodeSlab.SizeF = New System.Drawing.SizeF(840.0!, 240.0!)
        BarCodeSlab.StylePriority.UseFont = False
        BarCodeSlab.Symbology = Code128Generator1
        BarCodeSlab.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        LblSlabBarcode.Dpi = 254.0F
        LblSlabBarcode.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode]")})
        LblSlabBarcode.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        LblSlabBarcode.LocationFloat = New DevExpress.Utils.PointFloat(40.0!, 365.0!)
        LblSlabBarcode.Name = "LblSlabBarcode"
        LblSlabBarcode.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        LblSlabBarcode.SizeF = New System.Drawing.SizeF(920.0!, 55.0!)
        LblSlabBarcode.CanGrow = False
        LblSlabBarcode.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        LblSlabBarcode.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        LblDimension.Dpi = 254.0F
        LblDimension.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText]")})
        LblDimension.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        LblDimension.LocationFloat = New DevExpress.Utils.PointFloat(40.0!, 440.0!)
        LblDimension.Multiline = True
        LblDimension.Name = "LblDimension"
        LblDimension.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        LblDimension.SizeF = New System.Drawing.SizeF(920.0!, 65.0!)
        LblDimension.StylePriority.UseFont = False
        LblDimension.StylePriority.UseTextAlignment = False
        LblDimension.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Bands.AddRange(New DevExpress.XtraReports.UI.Band() {TopMargin, BottomMargin, Detail})
        Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Landscape = False
        Margins = New DevExpress.Drawing.DXMargins(0.0F, 0.0F, 0.0F, 0.0F)
        PageHeight = 600
        PageWidth = 1000
        PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        PaperName = "Zebra 100x60 mm"
        RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.No
        SnapGridSize = 10.0F
        Version = "24.2"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents LblItemName As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BarCodeSlab As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblSlabBarcode As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblDimension As DevExpress.XtraReports.UI.XRLabel
End Class
