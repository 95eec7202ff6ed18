<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptBarcodeLabel2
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

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Dim Watermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.info_labe = New DevExpress.XtraReports.UI.XRLabel()
        Me.sar_label = New DevExpress.XtraReports.UI.XRLabel()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        Me.Text2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.barcode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Text1 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Titel = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 0.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 0.6167292!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'XrLabel1
        '
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Text2")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 105.5379!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(228.0!, 24.41444!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1, Me.info_labe, Me.sar_label, Me.BarCode_label})
        Me.Detail.HeightF = 146.1935!
        Me.Detail.Name = "Detail"
        '
        'info_labe
        '
        Me.info_labe.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Titel")})
        Me.info_labe.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.info_labe.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.info_labe.Multiline = True
        Me.info_labe.Name = "info_labe"
        Me.info_labe.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.info_labe.SizeF = New System.Drawing.SizeF(228.0!, 25.33565!)
        Me.info_labe.StylePriority.UseBorders = False
        Me.info_labe.StylePriority.UseFont = False
        Me.info_labe.StylePriority.UseTextAlignment = False
        Me.info_labe.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'sar_label
        '
        Me.sar_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Text1")})
        Me.sar_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.sar_label.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 25.77252!)
        Me.sar_label.Multiline = True
        Me.sar_label.Name = "sar_label"
        Me.sar_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.sar_label.SizeF = New System.Drawing.SizeF(228.0!, 27.07562!)
        Me.sar_label.StylePriority.UseFont = False
        Me.sar_label.StylePriority.UseTextAlignment = False
        Me.sar_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        '
        'BarCode_label
        '
        Me.BarCode_label.AutoModule = True
        Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?barcode")})
        Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 52.84814!)
        Me.BarCode_label.Name = "BarCode_label"
        Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.BarCode_label.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.BarCode_label.SizeF = New System.Drawing.SizeF(228.0!, 52.68978!)
        Me.BarCode_label.StylePriority.UseFont = False
        Me.BarCode_label.StylePriority.UseTextAlignment = False
        Me.BarCode_label.Symbology = Code128Generator1
        Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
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
        'RptBarcodeLabel2
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail})
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.6167292!)
        Me.PageHeight = 157
        Me.PageWidth = 228
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Me.PaperName = "Custom"
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Text2, DevExpress.XtraReports.Parameters.Orientation.Vertical), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.barcode, DevExpress.XtraReports.Parameters.Orientation.Vertical), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Text1, DevExpress.XtraReports.Parameters.Orientation.Vertical), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Titel, DevExpress.XtraReports.Parameters.Orientation.Vertical)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.Text2, Me.barcode, Me.Text1, Me.Titel})
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        Watermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {Watermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents sar_label As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Text2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents barcode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Text1 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Titel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents info_labe As DevExpress.XtraReports.UI.XRLabel
End Class
