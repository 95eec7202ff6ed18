<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptLabSpecimenLabel
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the XtraReport Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the XtraReport Designer
    'It can be modified using the XtraReport Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.SampleBarcode = New DevExpress.XtraReports.UI.XRBarCode()
        Me.TubeLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.FileLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.DateLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.SampleCodeLabel = New DevExpress.XtraReports.UI.XRLabel()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Dpi = 254.0!
        Me.Detail.HeightF = 200.0!
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 254.0!
        Me.TopMargin.HeightF = 0.0!
        '
        'BottomMargin
        '
        Me.BottomMargin.Dpi = 254.0!
        Me.BottomMargin.HeightF = 0.0!
        '
        'SampleBarcode
        '
        Me.SampleBarcode.AutoModule = True
        Me.SampleBarcode.Dpi = 254.0!
        Me.SampleBarcode.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SampleBarcode.LocationFloat = New DevExpress.Utils.PointFloat(8.0!, 64.0!)
        Me.SampleBarcode.Name = "SampleBarcode"
        Me.SampleBarcode.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 2, 2, 254.0!)
        Me.SampleBarcode.ShowText = False
        Me.SampleBarcode.SizeF = New System.Drawing.SizeF(384.0!, 70.0!)
        Me.SampleBarcode.StylePriority.UseFont = False
        Me.SampleBarcode.StylePriority.UseTextAlignment = False
        Me.SampleBarcode.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.SampleBarcode.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'TubeLabel
        '
        Me.TubeLabel.CanGrow = False
        Me.TubeLabel.Dpi = 254.0!
        Me.TubeLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.TubeLabel.LocationFloat = New DevExpress.Utils.PointFloat(8.0!, 4.0!)
        Me.TubeLabel.Multiline = False
        Me.TubeLabel.Name = "TubeLabel"
        Me.TubeLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 254.0!)
        Me.TubeLabel.SizeF = New System.Drawing.SizeF(384.0!, 30.0!)
        Me.TubeLabel.StylePriority.UseFont = False
        Me.TubeLabel.StylePriority.UseTextAlignment = False
        Me.TubeLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.TubeLabel.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.TubeLabel.WordWrap = False
        '
        'FileLabel
        '
        Me.FileLabel.CanGrow = False
        Me.FileLabel.Dpi = 254.0!
        Me.FileLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.FileLabel.LocationFloat = New DevExpress.Utils.PointFloat(150.0!, 36.0!)
        Me.FileLabel.Multiline = False
        Me.FileLabel.Name = "FileLabel"
        Me.FileLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 254.0!)
        Me.FileLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.FileLabel.SizeF = New System.Drawing.SizeF(242.0!, 26.0!)
        Me.FileLabel.StylePriority.UseFont = False
        Me.FileLabel.StylePriority.UseTextAlignment = False
        Me.FileLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.FileLabel.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.FileLabel.WordWrap = False
        '
        'DateLabel
        '
        Me.DateLabel.CanGrow = False
        Me.DateLabel.Dpi = 254.0!
        Me.DateLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.5!)
        Me.DateLabel.LocationFloat = New DevExpress.Utils.PointFloat(8.0!, 36.0!)
        Me.DateLabel.Multiline = False
        Me.DateLabel.Name = "DateLabel"
        Me.DateLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 254.0!)
        Me.DateLabel.SizeF = New System.Drawing.SizeF(140.0!, 26.0!)
        Me.DateLabel.StylePriority.UseFont = False
        Me.DateLabel.StylePriority.UseTextAlignment = False
        Me.DateLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.DateLabel.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.DateLabel.WordWrap = False
        '
        'SampleCodeLabel
        '
        Me.SampleCodeLabel.AllowMarkupText = False
        Me.SampleCodeLabel.CanGrow = False
        Me.SampleCodeLabel.Dpi = 254.0!
        Me.SampleCodeLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SampleCodeLabel.LocationFloat = New DevExpress.Utils.PointFloat(8.0!, 136.0!)
        Me.SampleCodeLabel.Multiline = False
        Me.SampleCodeLabel.Name = "SampleCodeLabel"
        Me.SampleCodeLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 254.0!)
        Me.SampleCodeLabel.SizeF = New System.Drawing.SizeF(384.0!, 60.0!)
        Me.SampleCodeLabel.StylePriority.UseFont = False
        Me.SampleCodeLabel.StylePriority.UseTextAlignment = False
        Me.SampleCodeLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.SampleCodeLabel.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.SampleCodeLabel.WordWrap = False
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.TubeLabel, Me.FileLabel, Me.DateLabel, Me.SampleBarcode, Me.SampleCodeLabel})
        '
        'RptLabSpecimenLabel
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail})
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        Me.Dpi = 254.0!
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.Landscape = False
        Me.Margins = New DevExpress.Drawing.DXMargins(0!, 0!, 0!, 0!)
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Me.PaperName = "Velrato Lab 40x20 mm"
        Me.PageWidth = 400
        Me.PageHeight = 200
        Me.SnapGridSize = 10.0!
        Me.Version = "24.2"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents SampleBarcode As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents TubeLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FileLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DateLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SampleCodeLabel As DevExpress.XtraReports.UI.XRLabel
End Class
