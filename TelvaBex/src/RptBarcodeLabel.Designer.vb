<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptBarcodeLabel
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the DevExpress Report Designer
    'It can be modified using the DevExpress Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim Code128Generator3 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
    Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.sar_label = New DevExpress.XtraReports.UI.XRLabel()
        Me.info_labe = New DevExpress.XtraReports.UI.XRLabel()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        Me.Text2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.barcode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Text1 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Titel = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1, Me.sar_label, Me.info_labe, Me.BarCode_label})
        Me.Detail.HeightF = 97.97366!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'XrLabel1
        '
        Me.XrLabel1.CanGrow = False
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Parameters.Text2]")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(3.0!, 73.91367!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(151.34!, 24.06!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'sar_label
        '
        Me.sar_label.CanGrow = False
        Me.sar_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Parameters.Text1]")})
        Me.sar_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.sar_label.LocationFloat = New DevExpress.Utils.PointFloat(3.0!, 17.20833!)
        Me.sar_label.Multiline = True
        Me.sar_label.Name = "sar_label"
        Me.sar_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.sar_label.SizeF = New System.Drawing.SizeF(151.3377!, 15.62416!)
        Me.sar_label.StylePriority.UseFont = False
        Me.sar_label.StylePriority.UseTextAlignment = False
        Me.sar_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'info_labe
        '
        Me.info_labe.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.info_labe.CanGrow = False
        Me.info_labe.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Parameters.Titel]")})
        Me.info_labe.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.info_labe.LocationFloat = New DevExpress.Utils.PointFloat(3.0!, 0.9999985!)
        Me.info_labe.Name = "info_labe"
        Me.info_labe.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.info_labe.SizeF = New System.Drawing.SizeF(151.3377!, 15.03954!)
        Me.info_labe.StylePriority.UseBackColor = False
        Me.info_labe.StylePriority.UseBorders = False
        Me.info_labe.StylePriority.UseFont = False
        Me.info_labe.StylePriority.UseTextAlignment = False
        Me.info_labe.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.info_labe.WordWrap = False
        '
        'BarCode_label
        '
        Me.BarCode_label.AutoModule = True
        Me.BarCode_label.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Parameters.barcode]")})
        Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(3.0!, 32.83249!)
        Me.BarCode_label.Name = "BarCode_label"
        Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.BarCode_label.SizeF = New System.Drawing.SizeF(151.3377!, 41.08118!)
        Me.BarCode_label.StylePriority.UseFont = False
        Me.BarCode_label.StylePriority.UseTextAlignment = False
        Me.BarCode_label.Symbology = Code128Generator3
        Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'Text2
        '
        Me.Text2.AllowNull = True
        Me.Text2.Description = "Text2"
        Me.Text2.Name = "Text2"
        Me.Text2.Visible = False
        '
        'barcode
        '
        Me.barcode.AllowNull = True
        Me.barcode.Description = "barcode"
        Me.barcode.Name = "barcode"
        Me.barcode.Visible = False
        '
        'Text1
        '
        Me.Text1.AllowNull = True
        Me.Text1.Description = "Text1"
        Me.Text1.Name = "Text1"
        Me.Text1.Visible = False
        '
        'Titel
        '
        Me.Titel.AllowNull = True
        Me.Titel.Description = "Titel"
        Me.Titel.Name = "Titel"
        Me.Titel.Visible = False
        '
        'RptBarcodeLabel
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail})
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.0!)
        Me.PageHeight = 98
        Me.PageWidth = 157
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Me.PaperName = "Custom"
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Text2, DevExpress.XtraReports.Parameters.Orientation.Vertical), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.barcode, DevExpress.XtraReports.Parameters.Orientation.Vertical), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Text1, DevExpress.XtraReports.Parameters.Orientation.Vertical), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Titel, DevExpress.XtraReports.Parameters.Orientation.Vertical)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.Text2, Me.barcode, Me.Text1, Me.Titel})
        Me.RequestParameters = False
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents info_labe As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents sar_label As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Text2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents barcode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Text1 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Titel As DevExpress.XtraReports.Parameters.Parameter
End Class
