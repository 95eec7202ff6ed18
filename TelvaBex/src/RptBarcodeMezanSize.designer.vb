<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptBarcodeMezanSize
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
    Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
    Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
    Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
    Me.ItemBarcode = New DevExpress.XtraReports.Parameters.Parameter()
    Me.ItemName = New DevExpress.XtraReports.Parameters.Parameter()
    Me.ItemSar = New DevExpress.XtraReports.Parameters.Parameter()
    Me.Titel = New DevExpress.XtraReports.Parameters.Parameter()
    Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
    Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
    Me.sar_label = New DevExpress.XtraReports.UI.XRLabel()
    Me.info_labe = New DevExpress.XtraReports.UI.XRLabel()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'TopMargin
    '
    Me.TopMargin.HeightF = 0!
    Me.TopMargin.Name = "TopMargin"
    '
    'BottomMargin
    '
    Me.BottomMargin.HeightF = 0.6167292!
    Me.BottomMargin.Name = "BottomMargin"
    '
    'Detail
    '
    Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.BarCode_label, Me.XrLabel1, Me.sar_label, Me.info_labe})
    Me.Detail.HeightF = 146.1935!
    Me.Detail.Name = "Detail"
    '
    'ItemBarcode
    '
    Me.ItemBarcode.AllowNull = True
    Me.ItemBarcode.Description = "ItemBarcode"
    Me.ItemBarcode.Name = "ItemBarcode"
    Me.ItemBarcode.Visible = False
    '
    'ItemName
    '
    Me.ItemName.AllowNull = True
    Me.ItemName.Description = "ItemName"
    Me.ItemName.Name = "ItemName"
    Me.ItemName.Visible = False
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
    'BarCode_label
    '
    Me.BarCode_label.AutoModule = True
    Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemBarcode")})
    Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
    Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(4.687497!, 30.21845!)
    Me.BarCode_label.Name = "BarCode_label"
    Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
    Me.BarCode_label.SizeF = New System.Drawing.SizeF(223.3125!, 55.07457!)
    Me.BarCode_label.StylePriority.UseFont = False
    Me.BarCode_label.StylePriority.UseTextAlignment = False
    Me.BarCode_label.Symbology = code128Generator1
    Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
    '
    'XrLabel1
    '
    Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemName")})
    Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
    Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(4.687497!, 85.29302!)
    Me.XrLabel1.Multiline = True
    Me.XrLabel1.Name = "XrLabel1"
    Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
    Me.XrLabel1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
    Me.XrLabel1.SizeF = New System.Drawing.SizeF(223.3125!, 32.17159!)
    Me.XrLabel1.StylePriority.UseFont = False
    Me.XrLabel1.StylePriority.UseTextAlignment = False
    Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
    '
    'sar_label
    '
    Me.sar_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemSar")})
    Me.sar_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
    Me.sar_label.LocationFloat = New DevExpress.Utils.PointFloat(4.6875!, 1.467551!)
    Me.sar_label.Multiline = True
    Me.sar_label.Name = "sar_label"
    Me.sar_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
    Me.sar_label.SizeF = New System.Drawing.SizeF(223.3125!, 28.7509!)
    Me.sar_label.StylePriority.UseFont = False
    Me.sar_label.StylePriority.UseTextAlignment = False
    Me.sar_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
    '
    'info_labe
    '
    Me.info_labe.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Titel")})
    Me.info_labe.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
    Me.info_labe.LocationFloat = New DevExpress.Utils.PointFloat(4.340199!, 1.467561!)
    Me.info_labe.Multiline = True
    Me.info_labe.Name = "info_labe"
    Me.info_labe.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
    Me.info_labe.SizeF = New System.Drawing.SizeF(223.6598!, 28.75089!)
    Me.info_labe.StylePriority.UseFont = False
    Me.info_labe.StylePriority.UseTextAlignment = False
    Me.info_labe.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
    '
    'RptBarcodeMezanSize
    '
    Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail})
    Me.Font = New DevExpress.Drawing.DXFont("Arial", 8.0!)
    Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.6167292!)
    Me.PageHeight = 157
    Me.PageWidth = 228
    Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
    Me.PaperName = "Custom"
    Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ItemBarcode, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ItemName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ItemSar, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Titel, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
    Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.ItemBarcode, Me.ItemName, Me.ItemSar, Me.Titel})
    Me.Version = "24.1"
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ItemBarcode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ItemName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ItemSar As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Titel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents sar_label As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents info_labe As DevExpress.XtraReports.UI.XRLabel
End Class
