<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptBarcodeLabelHozma
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim Code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.LblItemName = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblTotalArea = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblSlabCount = New DevExpress.XtraReports.UI.XRLabel()
        Me.BarCodePackage = New DevExpress.XtraReports.UI.XRBarCode()
        Me.LblPackageBarcode = New DevExpress.XtraReports.UI.XRLabel()
        Me.ItemName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PackageBarcode = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SlabCount = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TotalArea = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        Me.Dpi = 254.0!
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 254.0!
        Me.TopMargin.HeightF = 0.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Dpi = 254.0!
        Me.BottomMargin.HeightF = 0.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.Detail.Dpi = 254.0!
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblItemName, Me.LblTotalArea, Me.LblSlabCount, Me.BarCodePackage, Me.LblPackageBarcode})
        Me.Detail.HeightF = 600.0!
        Me.Detail.Name = "Detail"
        '
        'LblItemName
        '
        Me.LblItemName.Dpi = 254.0!
        Me.LblItemName.CanGrow = False
        Me.LblItemName.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemName")})
        Me.LblItemName.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblItemName.LocationFloat = New DevExpress.Utils.PointFloat(40.0!, 20.0!)
        Me.LblItemName.Multiline = True
        Me.LblItemName.Name = "LblItemName"
        Me.LblItemName.Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 0, 0, 254.0!)
        Me.LblItemName.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblItemName.SizeF = New System.Drawing.SizeF(920.0!, 80.0!)
        Me.LblItemName.StylePriority.UseFont = False
        Me.LblItemName.StylePriority.UseTextAlignment = False
        Me.LblItemName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemName.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblItemName.WordWrap = True
        '
        'LblTotalArea
        '
        Me.LblTotalArea.Dpi = 254.0!
        Me.LblTotalArea.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TotalArea")})
        Me.LblTotalArea.Font = New DevExpress.Drawing.DXFont("Segoe UI", 13.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblTotalArea.LocationFloat = New DevExpress.Utils.PointFloat(40.0!, 110.0!)
        Me.LblTotalArea.Name = "LblTotalArea"
        Me.LblTotalArea.SizeF = New System.Drawing.SizeF(920.0!, 50.0!)
        Me.LblTotalArea.StylePriority.UseFont = False
        Me.LblTotalArea.StylePriority.UseTextAlignment = False
        Me.LblTotalArea.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblTotalArea.TextFormatString = "إجمالي المساحة: {0}"
        '
        'LblSlabCount
        '
        Me.LblSlabCount.Dpi = 254.0!
        Me.LblSlabCount.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SlabCount")})
        Me.LblSlabCount.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSlabCount.LocationFloat = New DevExpress.Utils.PointFloat(40.0!, 165.0!)
        Me.LblSlabCount.Name = "LblSlabCount"
        Me.LblSlabCount.SizeF = New System.Drawing.SizeF(920.0!, 45.0!)
        Me.LblSlabCount.StylePriority.UseFont = False
        Me.LblSlabCount.StylePriority.UseTextAlignment = False
        Me.LblSlabCount.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblSlabCount.TextFormatString = "عدد الألواح: {0}"
        '
        'BarCodePackage
        '
        Me.BarCodePackage.Dpi = 254.0!
        Me.BarCodePackage.AutoModule = True
        Me.BarCodePackage.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?PackageBarcode")})
        Me.BarCodePackage.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        Me.BarCodePackage.LocationFloat = New DevExpress.Utils.PointFloat(80.0!, 225.0!)
        Me.BarCodePackage.Name = "BarCodePackage"
        Me.BarCodePackage.Padding = New DevExpress.XtraPrinting.PaddingInfo(40, 40, 8, 8, 254.0!)
        Me.BarCodePackage.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.BarCodePackage.ShowText = False
        Me.BarCodePackage.SizeF = New System.Drawing.SizeF(840.0!, 245.0!)
        Me.BarCodePackage.StylePriority.UseFont = False
        Me.BarCodePackage.Symbology = Code128Generator1
        Me.BarCodePackage.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblPackageBarcode
        '
        Me.LblPackageBarcode.Dpi = 254.0!
        Me.LblPackageBarcode.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?PackageBarcode")})
        Me.LblPackageBarcode.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblPackageBarcode.LocationFloat = New DevExpress.Utils.PointFloat(40.0!, 475.0!)
        Me.LblPackageBarcode.Name = "LblPackageBarcode"
        Me.LblPackageBarcode.SizeF = New System.Drawing.SizeF(920.0!, 45.0!)
        Me.LblPackageBarcode.StylePriority.UseFont = False
        Me.LblPackageBarcode.StylePriority.UseTextAlignment = False
        Me.LblPackageBarcode.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblPackageBarcode.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblPackageBarcode.TextFormatString = "{0}"
        '
        'ItemName
        '
        Me.ItemName.AllowNull = True
        Me.ItemName.Description = "اسم الصنف"
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Visible = False
        '
        'PackageBarcode
        '
        Me.PackageBarcode.AllowNull = True
        Me.PackageBarcode.Description = "رقم الحزمة"
        Me.PackageBarcode.Name = "PackageBarcode"
        Me.PackageBarcode.Visible = False
        '
        'SlabCount
        '
        Me.SlabCount.Description = "عدد الألواح"
        Me.SlabCount.Name = "SlabCount"
        Me.SlabCount.Type = GetType(Integer)
        Me.SlabCount.ValueInfo = "0"
        Me.SlabCount.Visible = False
        '
        'TotalArea
        '
        Me.TotalArea.AllowNull = True
        Me.TotalArea.Description = "إجمالي المساحة"
        Me.TotalArea.Name = "TotalArea"
        Me.TotalArea.Visible = False
        '
        'RptBarcodeLabelHozma
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.Landscape = False
        Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.0!)
        Me.PageHeight = 600
        Me.PageWidth = 1000
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Me.PaperName = "Zebra 100x60 mm"
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.ItemName, Me.PackageBarcode, Me.SlabCount, Me.TotalArea})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.SnapGridSize = 10.0!
        Me.Version = "24.2"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents LblItemName As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblTotalArea As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSlabCount As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BarCodePackage As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents LblPackageBarcode As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ItemName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PackageBarcode As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SlabCount As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TotalArea As DevExpress.XtraReports.Parameters.Parameter
End Class
