<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptBarcode
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the DevExpress Report Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the DevExpress Report Designer
    'It can be modified using the DevExpress Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.info_labe = New DevExpress.XtraReports.UI.XRLabel()
        Me.sar_label = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        Me.ItemName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ItemBarcode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ItemSar = New DevExpress.XtraReports.Parameters.Parameter()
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
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.info_labe, Me.sar_label, Me.XrLabel1, Me.BarCode_label})
        Me.Detail.HeightF = 113.875!
        Me.Detail.Name = "Detail"
        '
        'info_labe
        '
        Me.info_labe.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Titel")})
        Me.info_labe.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.info_labe.LocationFloat = New DevExpress.Utils.PointFloat(4.340199!, 1.46756!)
        Me.info_labe.Multiline = True
        Me.info_labe.Name = "info_labe"
        Me.info_labe.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.info_labe.SizeF = New System.Drawing.SizeF(140.9723!, 18.65975!)
        Me.info_labe.StylePriority.UseFont = False
        Me.info_labe.StylePriority.UseTextAlignment = False
        Me.info_labe.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'sar_label
        '
        Me.sar_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemSar")})
        Me.sar_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.sar_label.LocationFloat = New DevExpress.Utils.PointFloat(4.6875!, 1.467551!)
        Me.sar_label.Multiline = True
        Me.sar_label.Name = "sar_label"
        Me.sar_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.sar_label.SizeF = New System.Drawing.SizeF(140.625!, 18.65976!)
        Me.sar_label.StylePriority.UseFont = False
        Me.sar_label.StylePriority.UseTextAlignment = False
        Me.sar_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel1
        '
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemName")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(4.687496!, 65.70483!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(140.625!, 20.12732!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'BarCode_label
        '
        Me.BarCode_label.AutoModule = True
        Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemBarcode")})
        Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(10.0!, 25.47401!)
        Me.BarCode_label.Name = "BarCode_label"
        Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.BarCode_label.SizeF = New System.Drawing.SizeF(130.0!, 40.23082!)
        Me.BarCode_label.StylePriority.UseFont = False
        Me.BarCode_label.StylePriority.UseTextAlignment = False
        Me.BarCode_label.Symbology = Code128Generator1
        Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'ItemName
        '
        Me.ItemName.AllowNull = True
        Me.ItemName.Description = "ItemName"
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Visible = False
        '
        'ItemBarcode
        '
        Me.ItemBarcode.AllowNull = True
        Me.ItemBarcode.Description = "ItemBarcode"
        Me.ItemBarcode.Name = "ItemBarcode"
        Me.ItemBarcode.Visible = False
        '
        'ItemSar
        '
        Me.ItemSar.AllowNull = True
        Me.ItemSar.Description = "ItemSar"
        Me.ItemSar.Name = "ItemSar"
        Me.ItemSar.Visible = False
        '
        'Titel
        '
        Me.Titel.AllowNull = True
        Me.Titel.Description = "Titel"
        Me.Titel.Name = "Titel"
        Me.Titel.Visible = False
        '
        'RptBarcode
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail})
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.0!)
        Me.PageHeight = 100
        Me.PageWidth = 150
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Me.PaperName = "Custom"
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ItemName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ItemBarcode, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ItemSar, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Titel, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.ItemName, Me.ItemBarcode, Me.ItemSar, Me.Titel})
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents sar_label As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ItemName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ItemBarcode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ItemSar As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Titel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents info_labe As DevExpress.XtraReports.UI.XRLabel
End Class
