Partial Class RptBarcodeLabelHozmaDetails
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the report designer
    'It can be modified using the report designer.  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Detail = New DevExpress.XtraReports.UI.DetailBand()
        PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        LblItemName = New DevExpress.XtraReports.UI.XRLabel()
        LblItemNameLine2 = New DevExpress.XtraReports.UI.XRLabel()
        LblPackageBarcode = New DevExpress.XtraReports.UI.XRLabel()
        PageNumber = New DevExpress.XtraReports.UI.XRLabel()
        HeaderLine = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow01 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode01 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension01 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply01 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength01 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea01 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit01 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent01 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence01 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine01 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow02 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode02 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension02 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply02 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength02 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea02 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit02 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent02 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence02 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine02 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow03 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode03 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension03 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply03 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength03 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea03 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit03 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent03 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence03 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine03 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow04 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode04 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension04 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply04 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength04 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea04 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit04 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent04 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence04 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine04 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow05 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode05 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension05 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply05 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength05 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea05 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit05 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent05 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence05 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine05 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow06 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode06 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension06 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply06 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength06 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea06 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit06 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent06 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence06 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine06 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow07 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode07 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension07 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply07 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength07 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea07 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit07 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent07 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence07 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine07 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow08 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode08 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension08 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply08 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength08 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea08 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit08 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent08 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence08 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine08 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow09 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode09 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension09 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply09 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength09 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea09 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit09 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent09 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence09 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine09 = New DevExpress.XtraReports.UI.XRLine()
        BarCodeRow10 = New DevExpress.XtraReports.UI.XRBarCode()
        LblItemBarcode10 = New DevExpress.XtraReports.UI.XRLabel()
        LblDimension10 = New DevExpress.XtraReports.UI.XRLabel()
        LblMultiply10 = New DevExpress.XtraReports.UI.XRLabel()
        LblLength10 = New DevExpress.XtraReports.UI.XRLabel()
        LblArea10 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaUnit10 = New DevExpress.XtraReports.UI.XRLabel()
        LblAreaExponent10 = New DevExpress.XtraReports.UI.XRLabel()
        LblSequence10 = New DevExpress.XtraReports.UI.XRLabel()
        DetailLine10 = New DevExpress.XtraReports.UI.XRLine()
        ItemName = New DevExpress.XtraReports.Parameters.Parameter()
        ItemNameLine2 = New DevExpress.XtraReports.Parameters.Parameter()
        PackageBarcode = New DevExpress.XtraReports.Parameters.Parameter()
        TotalArea = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.TenthsOfAMillimeter
        Me.Dpi = 254.0!
        '
        'TopMargin
        '
        Me.TopMargin.Dpi = 254F
        Me.TopMargin.HeightF = 0F
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Dpi = 254F
        Me.BottomMargin.HeightF = 0F
        Me.BottomMargin.Name = "BottomMargin"
        '
        'PageHeader
        '
        Me.PageHeader.Dpi = 254F
        Me.PageHeader.HeightF = 0F
        Me.PageHeader.Name = "PageHeader"
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblItemName, Me.LblItemNameLine2, Me.LblPackageBarcode, Me.PageNumber, Me.HeaderLine, Me.BarCodeRow01, Me.LblItemBarcode01, Me.LblDimension01, Me.LblSequence01, Me.DetailLine01, Me.BarCodeRow02, Me.LblItemBarcode02, Me.LblDimension02, Me.LblSequence02, Me.DetailLine02, Me.BarCodeRow03, Me.LblItemBarcode03, Me.LblDimension03, Me.LblSequence03, Me.DetailLine03, Me.BarCodeRow04, Me.LblItemBarcode04, Me.LblDimension04, Me.LblSequence04, Me.DetailLine04, Me.BarCodeRow05, Me.LblItemBarcode05, Me.LblDimension05, Me.LblSequence05, Me.DetailLine05, Me.BarCodeRow06, Me.LblItemBarcode06, Me.LblDimension06, Me.LblSequence06, Me.DetailLine06, Me.BarCodeRow07, Me.LblItemBarcode07, Me.LblDimension07, Me.LblSequence07, Me.DetailLine07, Me.BarCodeRow08, Me.LblItemBarcode08, Me.LblDimension08, Me.LblSequence08, Me.DetailLine08, Me.BarCodeRow09, Me.LblItemBarcode09, Me.LblDimension09, Me.LblSequence09, Me.DetailLine09, Me.BarCodeRow10, Me.LblItemBarcode10, Me.LblDimension10, Me.LblSequence10, Me.DetailLine10})
        Me.Detail.Dpi = 254F
        Me.Detail.HeightF = 600F
        Me.Detail.Name = "Detail"
        Me.Detail.PageBreak = DevExpress.XtraReports.UI.PageBreak.AfterBandExceptLastEntry
        '
        'PageFooter
        '
        Me.PageFooter.Dpi = 254F
        Me.PageFooter.HeightF = 0F
        Me.PageFooter.Name = "PageFooter"
        '
        'LblItemName
        '
        Me.LblItemName.Angle = 90.0!
        Me.LblItemName.CanGrow = False
        Me.LblItemName.Dpi = 254F
        Me.LblItemName.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemName")})
        Me.LblItemName.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblItemName.LocationFloat = New DevExpress.Utils.PointFloat(30.0!, 40.0!)
        Me.LblItemName.Multiline = False
        Me.LblItemName.Name = "LblItemName"
        Me.LblItemName.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblItemName.SizeF = New System.Drawing.SizeF(42.0!, 510.0!)
        Me.LblItemName.StylePriority.UseFont = False
        Me.LblItemName.StylePriority.UseTextAlignment = False
        Me.LblItemName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemName.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblItemName.WordWrap = False
        '
        'LblItemNameLine2
        '
        Me.LblItemNameLine2.Angle = 90.0!
        Me.LblItemNameLine2.CanGrow = False
        Me.LblItemNameLine2.Dpi = 254F
        Me.LblItemNameLine2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemNameLine2")})
        Me.LblItemNameLine2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblItemNameLine2.LocationFloat = New DevExpress.Utils.PointFloat(73.0!, 40.0!)
        Me.LblItemNameLine2.Multiline = False
        Me.LblItemNameLine2.Name = "LblItemNameLine2"
        Me.LblItemNameLine2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblItemNameLine2.SizeF = New System.Drawing.SizeF(42.0!, 510.0!)
        Me.LblItemNameLine2.StylePriority.UseFont = False
        Me.LblItemNameLine2.StylePriority.UseTextAlignment = False
        Me.LblItemNameLine2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemNameLine2.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblItemNameLine2.WordWrap = False
        '
        'LblPackageBarcode
        '
        Me.LblPackageBarcode.Angle = 90.0!
        Me.LblPackageBarcode.CanGrow = False
        Me.LblPackageBarcode.Dpi = 254F
        Me.LblPackageBarcode.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('الحزمة: {0} | الإجمالي: {1}', ?PackageBarcode, ?TotalArea)")})
        Me.LblPackageBarcode.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblPackageBarcode.LocationFloat = New DevExpress.Utils.PointFloat(116.0!, 40.0!)
        Me.LblPackageBarcode.Name = "LblPackageBarcode"
        Me.LblPackageBarcode.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblPackageBarcode.SizeF = New System.Drawing.SizeF(28.0!, 510.0!)
        Me.LblPackageBarcode.StylePriority.UseFont = False
        Me.LblPackageBarcode.StylePriority.UseTextAlignment = False
        Me.LblPackageBarcode.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblPackageBarcode.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'PageNumber
        '
        Me.PageNumber.Angle = 90.0!
        Me.PageNumber.CanGrow = False
        Me.PageNumber.Dpi = 254F
        Me.PageNumber.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('صفحة {0} من {1}', [PageIndex], [PageCount])")})
        Me.PageNumber.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.5!)
        Me.PageNumber.LocationFloat = New DevExpress.Utils.PointFloat(920.0!, 380.0!)
        Me.PageNumber.Name = "PageNumber"
        Me.PageNumber.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.PageNumber.SizeF = New System.Drawing.SizeF(22.0!, 170.0!)
        Me.PageNumber.StylePriority.UseFont = False
        Me.PageNumber.StylePriority.UseTextAlignment = False
        Me.PageNumber.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'HeaderLine
        '
        Me.HeaderLine.Dpi = 254F
        Me.HeaderLine.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.HeaderLine.LocationFloat = New DevExpress.Utils.PointFloat(148.0!, 40.0!)
        Me.HeaderLine.Name = "HeaderLine"
        Me.HeaderLine.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow01
        '
        Me.BarCodeRow01.AutoModule = True
        Me.BarCodeRow01.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow01.Dpi = 254F
        Me.BarCodeRow01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode01]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.BarCodeRow01.LocationFloat = New DevExpress.Utils.PointFloat(155.0!, 315.0!)
        Me.BarCodeRow01.Name = "BarCodeRow01"
        Me.BarCodeRow01.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow01.ShowText = False
        Me.BarCodeRow01.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow01.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode01
        '
        Me.LblItemBarcode01.Angle = 90.0!
        Me.LblItemBarcode01.CanGrow = False
        Me.LblItemBarcode01.Dpi = 254F
        Me.LblItemBarcode01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode01]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.LblItemBarcode01.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode01.LocationFloat = New DevExpress.Utils.PointFloat(193.0!, 315.0!)
        Me.LblItemBarcode01.Name = "LblItemBarcode01"
        Me.LblItemBarcode01.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode01.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode01.StylePriority.UseFont = False
        Me.LblItemBarcode01.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode01.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension01
        '
        Me.LblDimension01.Angle = 90.0!
        Me.LblDimension01.CanGrow = False
        Me.LblDimension01.Dpi = 254F
        Me.LblDimension01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText01]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.LblDimension01.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension01.LocationFloat = New DevExpress.Utils.PointFloat(159.0!, 80.0!)
        Me.LblDimension01.Multiline = False
        Me.LblDimension01.Name = "LblDimension01"
        Me.LblDimension01.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension01.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension01.StylePriority.UseFont = False
        Me.LblDimension01.StylePriority.UseTextAlignment = False
        Me.LblDimension01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension01.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension01.WordWrap = False
        '
        'LblMultiply01
        '
        Me.LblMultiply01.Angle = 90.0!
        Me.LblMultiply01.CanGrow = False
        Me.LblMultiply01.Dpi = 254F
        Me.LblMultiply01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.LblMultiply01.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply01.LocationFloat = New DevExpress.Utils.PointFloat(155.0!, 395.0!)
        Me.LblMultiply01.Name = "LblMultiply01"
        Me.LblMultiply01.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply01.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply01.StylePriority.UseFont = False
        Me.LblMultiply01.StylePriority.UseTextAlignment = False
        Me.LblMultiply01.Text = "×"
        Me.LblMultiply01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength01
        '
        Me.LblLength01.Angle = 90.0!
        Me.LblLength01.CanGrow = False
        Me.LblLength01.Dpi = 254F
        Me.LblLength01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText01]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.LblLength01.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength01.LocationFloat = New DevExpress.Utils.PointFloat(155.0!, 320.0!)
        Me.LblLength01.Name = "LblLength01"
        Me.LblLength01.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength01.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength01.StylePriority.UseFont = False
        Me.LblLength01.StylePriority.UseTextAlignment = False
        Me.LblLength01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength01.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea01
        '
        Me.LblArea01.Angle = 90.0!
        Me.LblArea01.CanGrow = False
        Me.LblArea01.Dpi = 254F
        Me.LblArea01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText01]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.LblArea01.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea01.LocationFloat = New DevExpress.Utils.PointFloat(190.0!, 370.0!)
        Me.LblArea01.Name = "LblArea01"
        Me.LblArea01.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea01.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea01.StylePriority.UseFont = False
        Me.LblArea01.StylePriority.UseTextAlignment = False
        Me.LblArea01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea01.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit01
        '
        Me.LblAreaUnit01.Angle = 90.0!
        Me.LblAreaUnit01.CanGrow = False
        Me.LblAreaUnit01.Dpi = 254F
        Me.LblAreaUnit01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.LblAreaUnit01.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit01.LocationFloat = New DevExpress.Utils.PointFloat(190.0!, 335.0!)
        Me.LblAreaUnit01.Name = "LblAreaUnit01"
        Me.LblAreaUnit01.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit01.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit01.StylePriority.UseFont = False
        Me.LblAreaUnit01.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit01.Text = "م"
        Me.LblAreaUnit01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent01
        '
        Me.LblAreaExponent01.Angle = 90.0!
        Me.LblAreaExponent01.CanGrow = False
        Me.LblAreaExponent01.Dpi = 254F
        Me.LblAreaExponent01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.LblAreaExponent01.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent01.LocationFloat = New DevExpress.Utils.PointFloat(194.0!, 327.0!)
        Me.LblAreaExponent01.Name = "LblAreaExponent01"
        Me.LblAreaExponent01.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent01.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent01.StylePriority.UseFont = False
        Me.LblAreaExponent01.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent01.Text = "²"
        Me.LblAreaExponent01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence01
        '
        Me.LblSequence01.Angle = 90.0!
        Me.LblSequence01.CanGrow = False
        Me.LblSequence01.Dpi = 254F
        Me.LblSequence01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence01])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.LblSequence01.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence01.LocationFloat = New DevExpress.Utils.PointFloat(158.0!, 40.0!)
        Me.LblSequence01.Name = "LblSequence01"
        Me.LblSequence01.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence01.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence01.StylePriority.UseFont = False
        Me.LblSequence01.StylePriority.UseTextAlignment = False
        Me.LblSequence01.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine01
        '
        Me.DetailLine01.Dpi = 254F
        Me.DetailLine01.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow01]")})
        Me.DetailLine01.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine01.LocationFloat = New DevExpress.Utils.PointFloat(225.0!, 40.0!)
        Me.DetailLine01.Name = "DetailLine01"
        Me.DetailLine01.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow02
        '
        Me.BarCodeRow02.AutoModule = True
        Me.BarCodeRow02.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow02.Dpi = 254F
        Me.BarCodeRow02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode02]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.BarCodeRow02.LocationFloat = New DevExpress.Utils.PointFloat(230.0!, 315.0!)
        Me.BarCodeRow02.Name = "BarCodeRow02"
        Me.BarCodeRow02.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow02.ShowText = False
        Me.BarCodeRow02.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow02.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode02
        '
        Me.LblItemBarcode02.Angle = 90.0!
        Me.LblItemBarcode02.CanGrow = False
        Me.LblItemBarcode02.Dpi = 254F
        Me.LblItemBarcode02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode02]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.LblItemBarcode02.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode02.LocationFloat = New DevExpress.Utils.PointFloat(268.0!, 315.0!)
        Me.LblItemBarcode02.Name = "LblItemBarcode02"
        Me.LblItemBarcode02.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode02.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode02.StylePriority.UseFont = False
        Me.LblItemBarcode02.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode02.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension02
        '
        Me.LblDimension02.Angle = 90.0!
        Me.LblDimension02.CanGrow = False
        Me.LblDimension02.Dpi = 254F
        Me.LblDimension02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText02]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.LblDimension02.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension02.LocationFloat = New DevExpress.Utils.PointFloat(234.0!, 80.0!)
        Me.LblDimension02.Multiline = False
        Me.LblDimension02.Name = "LblDimension02"
        Me.LblDimension02.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension02.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension02.StylePriority.UseFont = False
        Me.LblDimension02.StylePriority.UseTextAlignment = False
        Me.LblDimension02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension02.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension02.WordWrap = False
        '
        'LblMultiply02
        '
        Me.LblMultiply02.Angle = 90.0!
        Me.LblMultiply02.CanGrow = False
        Me.LblMultiply02.Dpi = 254F
        Me.LblMultiply02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.LblMultiply02.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply02.LocationFloat = New DevExpress.Utils.PointFloat(230.0!, 395.0!)
        Me.LblMultiply02.Name = "LblMultiply02"
        Me.LblMultiply02.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply02.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply02.StylePriority.UseFont = False
        Me.LblMultiply02.StylePriority.UseTextAlignment = False
        Me.LblMultiply02.Text = "×"
        Me.LblMultiply02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength02
        '
        Me.LblLength02.Angle = 90.0!
        Me.LblLength02.CanGrow = False
        Me.LblLength02.Dpi = 254F
        Me.LblLength02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText02]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.LblLength02.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength02.LocationFloat = New DevExpress.Utils.PointFloat(230.0!, 320.0!)
        Me.LblLength02.Name = "LblLength02"
        Me.LblLength02.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength02.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength02.StylePriority.UseFont = False
        Me.LblLength02.StylePriority.UseTextAlignment = False
        Me.LblLength02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength02.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea02
        '
        Me.LblArea02.Angle = 90.0!
        Me.LblArea02.CanGrow = False
        Me.LblArea02.Dpi = 254F
        Me.LblArea02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText02]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.LblArea02.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea02.LocationFloat = New DevExpress.Utils.PointFloat(265.0!, 370.0!)
        Me.LblArea02.Name = "LblArea02"
        Me.LblArea02.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea02.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea02.StylePriority.UseFont = False
        Me.LblArea02.StylePriority.UseTextAlignment = False
        Me.LblArea02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea02.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit02
        '
        Me.LblAreaUnit02.Angle = 90.0!
        Me.LblAreaUnit02.CanGrow = False
        Me.LblAreaUnit02.Dpi = 254F
        Me.LblAreaUnit02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.LblAreaUnit02.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit02.LocationFloat = New DevExpress.Utils.PointFloat(265.0!, 335.0!)
        Me.LblAreaUnit02.Name = "LblAreaUnit02"
        Me.LblAreaUnit02.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit02.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit02.StylePriority.UseFont = False
        Me.LblAreaUnit02.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit02.Text = "م"
        Me.LblAreaUnit02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent02
        '
        Me.LblAreaExponent02.Angle = 90.0!
        Me.LblAreaExponent02.CanGrow = False
        Me.LblAreaExponent02.Dpi = 254F
        Me.LblAreaExponent02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.LblAreaExponent02.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent02.LocationFloat = New DevExpress.Utils.PointFloat(269.0!, 327.0!)
        Me.LblAreaExponent02.Name = "LblAreaExponent02"
        Me.LblAreaExponent02.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent02.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent02.StylePriority.UseFont = False
        Me.LblAreaExponent02.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent02.Text = "²"
        Me.LblAreaExponent02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence02
        '
        Me.LblSequence02.Angle = 90.0!
        Me.LblSequence02.CanGrow = False
        Me.LblSequence02.Dpi = 254F
        Me.LblSequence02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence02])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.LblSequence02.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence02.LocationFloat = New DevExpress.Utils.PointFloat(233.0!, 40.0!)
        Me.LblSequence02.Name = "LblSequence02"
        Me.LblSequence02.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence02.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence02.StylePriority.UseFont = False
        Me.LblSequence02.StylePriority.UseTextAlignment = False
        Me.LblSequence02.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine02
        '
        Me.DetailLine02.Dpi = 254F
        Me.DetailLine02.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow02]")})
        Me.DetailLine02.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine02.LocationFloat = New DevExpress.Utils.PointFloat(300.0!, 40.0!)
        Me.DetailLine02.Name = "DetailLine02"
        Me.DetailLine02.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow03
        '
        Me.BarCodeRow03.AutoModule = True
        Me.BarCodeRow03.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow03.Dpi = 254F
        Me.BarCodeRow03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode03]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.BarCodeRow03.LocationFloat = New DevExpress.Utils.PointFloat(305.0!, 315.0!)
        Me.BarCodeRow03.Name = "BarCodeRow03"
        Me.BarCodeRow03.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow03.ShowText = False
        Me.BarCodeRow03.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow03.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode03
        '
        Me.LblItemBarcode03.Angle = 90.0!
        Me.LblItemBarcode03.CanGrow = False
        Me.LblItemBarcode03.Dpi = 254F
        Me.LblItemBarcode03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode03]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.LblItemBarcode03.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode03.LocationFloat = New DevExpress.Utils.PointFloat(343.0!, 315.0!)
        Me.LblItemBarcode03.Name = "LblItemBarcode03"
        Me.LblItemBarcode03.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode03.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode03.StylePriority.UseFont = False
        Me.LblItemBarcode03.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode03.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension03
        '
        Me.LblDimension03.Angle = 90.0!
        Me.LblDimension03.CanGrow = False
        Me.LblDimension03.Dpi = 254F
        Me.LblDimension03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText03]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.LblDimension03.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension03.LocationFloat = New DevExpress.Utils.PointFloat(309.0!, 80.0!)
        Me.LblDimension03.Multiline = False
        Me.LblDimension03.Name = "LblDimension03"
        Me.LblDimension03.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension03.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension03.StylePriority.UseFont = False
        Me.LblDimension03.StylePriority.UseTextAlignment = False
        Me.LblDimension03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension03.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension03.WordWrap = False
        '
        'LblMultiply03
        '
        Me.LblMultiply03.Angle = 90.0!
        Me.LblMultiply03.CanGrow = False
        Me.LblMultiply03.Dpi = 254F
        Me.LblMultiply03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.LblMultiply03.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply03.LocationFloat = New DevExpress.Utils.PointFloat(305.0!, 395.0!)
        Me.LblMultiply03.Name = "LblMultiply03"
        Me.LblMultiply03.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply03.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply03.StylePriority.UseFont = False
        Me.LblMultiply03.StylePriority.UseTextAlignment = False
        Me.LblMultiply03.Text = "×"
        Me.LblMultiply03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength03
        '
        Me.LblLength03.Angle = 90.0!
        Me.LblLength03.CanGrow = False
        Me.LblLength03.Dpi = 254F
        Me.LblLength03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText03]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.LblLength03.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength03.LocationFloat = New DevExpress.Utils.PointFloat(305.0!, 320.0!)
        Me.LblLength03.Name = "LblLength03"
        Me.LblLength03.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength03.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength03.StylePriority.UseFont = False
        Me.LblLength03.StylePriority.UseTextAlignment = False
        Me.LblLength03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength03.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea03
        '
        Me.LblArea03.Angle = 90.0!
        Me.LblArea03.CanGrow = False
        Me.LblArea03.Dpi = 254F
        Me.LblArea03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText03]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.LblArea03.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea03.LocationFloat = New DevExpress.Utils.PointFloat(340.0!, 370.0!)
        Me.LblArea03.Name = "LblArea03"
        Me.LblArea03.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea03.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea03.StylePriority.UseFont = False
        Me.LblArea03.StylePriority.UseTextAlignment = False
        Me.LblArea03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea03.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit03
        '
        Me.LblAreaUnit03.Angle = 90.0!
        Me.LblAreaUnit03.CanGrow = False
        Me.LblAreaUnit03.Dpi = 254F
        Me.LblAreaUnit03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.LblAreaUnit03.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit03.LocationFloat = New DevExpress.Utils.PointFloat(340.0!, 335.0!)
        Me.LblAreaUnit03.Name = "LblAreaUnit03"
        Me.LblAreaUnit03.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit03.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit03.StylePriority.UseFont = False
        Me.LblAreaUnit03.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit03.Text = "م"
        Me.LblAreaUnit03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent03
        '
        Me.LblAreaExponent03.Angle = 90.0!
        Me.LblAreaExponent03.CanGrow = False
        Me.LblAreaExponent03.Dpi = 254F
        Me.LblAreaExponent03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.LblAreaExponent03.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent03.LocationFloat = New DevExpress.Utils.PointFloat(344.0!, 327.0!)
        Me.LblAreaExponent03.Name = "LblAreaExponent03"
        Me.LblAreaExponent03.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent03.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent03.StylePriority.UseFont = False
        Me.LblAreaExponent03.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent03.Text = "²"
        Me.LblAreaExponent03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence03
        '
        Me.LblSequence03.Angle = 90.0!
        Me.LblSequence03.CanGrow = False
        Me.LblSequence03.Dpi = 254F
        Me.LblSequence03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence03])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.LblSequence03.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence03.LocationFloat = New DevExpress.Utils.PointFloat(308.0!, 40.0!)
        Me.LblSequence03.Name = "LblSequence03"
        Me.LblSequence03.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence03.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence03.StylePriority.UseFont = False
        Me.LblSequence03.StylePriority.UseTextAlignment = False
        Me.LblSequence03.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine03
        '
        Me.DetailLine03.Dpi = 254F
        Me.DetailLine03.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow03]")})
        Me.DetailLine03.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine03.LocationFloat = New DevExpress.Utils.PointFloat(375.0!, 40.0!)
        Me.DetailLine03.Name = "DetailLine03"
        Me.DetailLine03.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow04
        '
        Me.BarCodeRow04.AutoModule = True
        Me.BarCodeRow04.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow04.Dpi = 254F
        Me.BarCodeRow04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode04]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.BarCodeRow04.LocationFloat = New DevExpress.Utils.PointFloat(380.0!, 315.0!)
        Me.BarCodeRow04.Name = "BarCodeRow04"
        Me.BarCodeRow04.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow04.ShowText = False
        Me.BarCodeRow04.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow04.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode04
        '
        Me.LblItemBarcode04.Angle = 90.0!
        Me.LblItemBarcode04.CanGrow = False
        Me.LblItemBarcode04.Dpi = 254F
        Me.LblItemBarcode04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode04]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.LblItemBarcode04.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode04.LocationFloat = New DevExpress.Utils.PointFloat(418.0!, 315.0!)
        Me.LblItemBarcode04.Name = "LblItemBarcode04"
        Me.LblItemBarcode04.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode04.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode04.StylePriority.UseFont = False
        Me.LblItemBarcode04.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode04.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension04
        '
        Me.LblDimension04.Angle = 90.0!
        Me.LblDimension04.CanGrow = False
        Me.LblDimension04.Dpi = 254F
        Me.LblDimension04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText04]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.LblDimension04.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension04.LocationFloat = New DevExpress.Utils.PointFloat(384.0!, 80.0!)
        Me.LblDimension04.Multiline = False
        Me.LblDimension04.Name = "LblDimension04"
        Me.LblDimension04.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension04.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension04.StylePriority.UseFont = False
        Me.LblDimension04.StylePriority.UseTextAlignment = False
        Me.LblDimension04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension04.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension04.WordWrap = False
        '
        'LblMultiply04
        '
        Me.LblMultiply04.Angle = 90.0!
        Me.LblMultiply04.CanGrow = False
        Me.LblMultiply04.Dpi = 254F
        Me.LblMultiply04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.LblMultiply04.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply04.LocationFloat = New DevExpress.Utils.PointFloat(380.0!, 395.0!)
        Me.LblMultiply04.Name = "LblMultiply04"
        Me.LblMultiply04.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply04.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply04.StylePriority.UseFont = False
        Me.LblMultiply04.StylePriority.UseTextAlignment = False
        Me.LblMultiply04.Text = "×"
        Me.LblMultiply04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength04
        '
        Me.LblLength04.Angle = 90.0!
        Me.LblLength04.CanGrow = False
        Me.LblLength04.Dpi = 254F
        Me.LblLength04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText04]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.LblLength04.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength04.LocationFloat = New DevExpress.Utils.PointFloat(380.0!, 320.0!)
        Me.LblLength04.Name = "LblLength04"
        Me.LblLength04.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength04.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength04.StylePriority.UseFont = False
        Me.LblLength04.StylePriority.UseTextAlignment = False
        Me.LblLength04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength04.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea04
        '
        Me.LblArea04.Angle = 90.0!
        Me.LblArea04.CanGrow = False
        Me.LblArea04.Dpi = 254F
        Me.LblArea04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText04]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.LblArea04.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea04.LocationFloat = New DevExpress.Utils.PointFloat(415.0!, 370.0!)
        Me.LblArea04.Name = "LblArea04"
        Me.LblArea04.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea04.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea04.StylePriority.UseFont = False
        Me.LblArea04.StylePriority.UseTextAlignment = False
        Me.LblArea04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea04.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit04
        '
        Me.LblAreaUnit04.Angle = 90.0!
        Me.LblAreaUnit04.CanGrow = False
        Me.LblAreaUnit04.Dpi = 254F
        Me.LblAreaUnit04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.LblAreaUnit04.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit04.LocationFloat = New DevExpress.Utils.PointFloat(415.0!, 335.0!)
        Me.LblAreaUnit04.Name = "LblAreaUnit04"
        Me.LblAreaUnit04.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit04.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit04.StylePriority.UseFont = False
        Me.LblAreaUnit04.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit04.Text = "م"
        Me.LblAreaUnit04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent04
        '
        Me.LblAreaExponent04.Angle = 90.0!
        Me.LblAreaExponent04.CanGrow = False
        Me.LblAreaExponent04.Dpi = 254F
        Me.LblAreaExponent04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.LblAreaExponent04.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent04.LocationFloat = New DevExpress.Utils.PointFloat(419.0!, 327.0!)
        Me.LblAreaExponent04.Name = "LblAreaExponent04"
        Me.LblAreaExponent04.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent04.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent04.StylePriority.UseFont = False
        Me.LblAreaExponent04.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent04.Text = "²"
        Me.LblAreaExponent04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence04
        '
        Me.LblSequence04.Angle = 90.0!
        Me.LblSequence04.CanGrow = False
        Me.LblSequence04.Dpi = 254F
        Me.LblSequence04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence04])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.LblSequence04.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence04.LocationFloat = New DevExpress.Utils.PointFloat(383.0!, 40.0!)
        Me.LblSequence04.Name = "LblSequence04"
        Me.LblSequence04.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence04.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence04.StylePriority.UseFont = False
        Me.LblSequence04.StylePriority.UseTextAlignment = False
        Me.LblSequence04.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine04
        '
        Me.DetailLine04.Dpi = 254F
        Me.DetailLine04.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow04]")})
        Me.DetailLine04.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine04.LocationFloat = New DevExpress.Utils.PointFloat(450.0!, 40.0!)
        Me.DetailLine04.Name = "DetailLine04"
        Me.DetailLine04.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow05
        '
        Me.BarCodeRow05.AutoModule = True
        Me.BarCodeRow05.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow05.Dpi = 254F
        Me.BarCodeRow05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode05]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.BarCodeRow05.LocationFloat = New DevExpress.Utils.PointFloat(455.0!, 315.0!)
        Me.BarCodeRow05.Name = "BarCodeRow05"
        Me.BarCodeRow05.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow05.ShowText = False
        Me.BarCodeRow05.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow05.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode05
        '
        Me.LblItemBarcode05.Angle = 90.0!
        Me.LblItemBarcode05.CanGrow = False
        Me.LblItemBarcode05.Dpi = 254F
        Me.LblItemBarcode05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode05]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.LblItemBarcode05.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode05.LocationFloat = New DevExpress.Utils.PointFloat(493.0!, 315.0!)
        Me.LblItemBarcode05.Name = "LblItemBarcode05"
        Me.LblItemBarcode05.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode05.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode05.StylePriority.UseFont = False
        Me.LblItemBarcode05.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode05.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension05
        '
        Me.LblDimension05.Angle = 90.0!
        Me.LblDimension05.CanGrow = False
        Me.LblDimension05.Dpi = 254F
        Me.LblDimension05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText05]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.LblDimension05.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension05.LocationFloat = New DevExpress.Utils.PointFloat(459.0!, 80.0!)
        Me.LblDimension05.Multiline = False
        Me.LblDimension05.Name = "LblDimension05"
        Me.LblDimension05.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension05.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension05.StylePriority.UseFont = False
        Me.LblDimension05.StylePriority.UseTextAlignment = False
        Me.LblDimension05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension05.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension05.WordWrap = False
        '
        'LblMultiply05
        '
        Me.LblMultiply05.Angle = 90.0!
        Me.LblMultiply05.CanGrow = False
        Me.LblMultiply05.Dpi = 254F
        Me.LblMultiply05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.LblMultiply05.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply05.LocationFloat = New DevExpress.Utils.PointFloat(455.0!, 395.0!)
        Me.LblMultiply05.Name = "LblMultiply05"
        Me.LblMultiply05.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply05.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply05.StylePriority.UseFont = False
        Me.LblMultiply05.StylePriority.UseTextAlignment = False
        Me.LblMultiply05.Text = "×"
        Me.LblMultiply05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength05
        '
        Me.LblLength05.Angle = 90.0!
        Me.LblLength05.CanGrow = False
        Me.LblLength05.Dpi = 254F
        Me.LblLength05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText05]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.LblLength05.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength05.LocationFloat = New DevExpress.Utils.PointFloat(455.0!, 320.0!)
        Me.LblLength05.Name = "LblLength05"
        Me.LblLength05.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength05.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength05.StylePriority.UseFont = False
        Me.LblLength05.StylePriority.UseTextAlignment = False
        Me.LblLength05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength05.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea05
        '
        Me.LblArea05.Angle = 90.0!
        Me.LblArea05.CanGrow = False
        Me.LblArea05.Dpi = 254F
        Me.LblArea05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText05]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.LblArea05.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea05.LocationFloat = New DevExpress.Utils.PointFloat(490.0!, 370.0!)
        Me.LblArea05.Name = "LblArea05"
        Me.LblArea05.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea05.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea05.StylePriority.UseFont = False
        Me.LblArea05.StylePriority.UseTextAlignment = False
        Me.LblArea05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea05.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit05
        '
        Me.LblAreaUnit05.Angle = 90.0!
        Me.LblAreaUnit05.CanGrow = False
        Me.LblAreaUnit05.Dpi = 254F
        Me.LblAreaUnit05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.LblAreaUnit05.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit05.LocationFloat = New DevExpress.Utils.PointFloat(490.0!, 335.0!)
        Me.LblAreaUnit05.Name = "LblAreaUnit05"
        Me.LblAreaUnit05.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit05.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit05.StylePriority.UseFont = False
        Me.LblAreaUnit05.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit05.Text = "م"
        Me.LblAreaUnit05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent05
        '
        Me.LblAreaExponent05.Angle = 90.0!
        Me.LblAreaExponent05.CanGrow = False
        Me.LblAreaExponent05.Dpi = 254F
        Me.LblAreaExponent05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.LblAreaExponent05.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent05.LocationFloat = New DevExpress.Utils.PointFloat(494.0!, 327.0!)
        Me.LblAreaExponent05.Name = "LblAreaExponent05"
        Me.LblAreaExponent05.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent05.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent05.StylePriority.UseFont = False
        Me.LblAreaExponent05.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent05.Text = "²"
        Me.LblAreaExponent05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence05
        '
        Me.LblSequence05.Angle = 90.0!
        Me.LblSequence05.CanGrow = False
        Me.LblSequence05.Dpi = 254F
        Me.LblSequence05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence05])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.LblSequence05.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence05.LocationFloat = New DevExpress.Utils.PointFloat(458.0!, 40.0!)
        Me.LblSequence05.Name = "LblSequence05"
        Me.LblSequence05.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence05.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence05.StylePriority.UseFont = False
        Me.LblSequence05.StylePriority.UseTextAlignment = False
        Me.LblSequence05.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine05
        '
        Me.DetailLine05.Dpi = 254F
        Me.DetailLine05.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow05]")})
        Me.DetailLine05.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine05.LocationFloat = New DevExpress.Utils.PointFloat(525.0!, 40.0!)
        Me.DetailLine05.Name = "DetailLine05"
        Me.DetailLine05.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow06
        '
        Me.BarCodeRow06.AutoModule = True
        Me.BarCodeRow06.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow06.Dpi = 254F
        Me.BarCodeRow06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode06]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.BarCodeRow06.LocationFloat = New DevExpress.Utils.PointFloat(530.0!, 315.0!)
        Me.BarCodeRow06.Name = "BarCodeRow06"
        Me.BarCodeRow06.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow06.ShowText = False
        Me.BarCodeRow06.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow06.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode06
        '
        Me.LblItemBarcode06.Angle = 90.0!
        Me.LblItemBarcode06.CanGrow = False
        Me.LblItemBarcode06.Dpi = 254F
        Me.LblItemBarcode06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode06]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.LblItemBarcode06.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode06.LocationFloat = New DevExpress.Utils.PointFloat(568.0!, 315.0!)
        Me.LblItemBarcode06.Name = "LblItemBarcode06"
        Me.LblItemBarcode06.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode06.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode06.StylePriority.UseFont = False
        Me.LblItemBarcode06.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode06.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension06
        '
        Me.LblDimension06.Angle = 90.0!
        Me.LblDimension06.CanGrow = False
        Me.LblDimension06.Dpi = 254F
        Me.LblDimension06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText06]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.LblDimension06.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension06.LocationFloat = New DevExpress.Utils.PointFloat(534.0!, 80.0!)
        Me.LblDimension06.Multiline = False
        Me.LblDimension06.Name = "LblDimension06"
        Me.LblDimension06.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension06.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension06.StylePriority.UseFont = False
        Me.LblDimension06.StylePriority.UseTextAlignment = False
        Me.LblDimension06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension06.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension06.WordWrap = False
        '
        'LblMultiply06
        '
        Me.LblMultiply06.Angle = 90.0!
        Me.LblMultiply06.CanGrow = False
        Me.LblMultiply06.Dpi = 254F
        Me.LblMultiply06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.LblMultiply06.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply06.LocationFloat = New DevExpress.Utils.PointFloat(530.0!, 395.0!)
        Me.LblMultiply06.Name = "LblMultiply06"
        Me.LblMultiply06.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply06.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply06.StylePriority.UseFont = False
        Me.LblMultiply06.StylePriority.UseTextAlignment = False
        Me.LblMultiply06.Text = "×"
        Me.LblMultiply06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength06
        '
        Me.LblLength06.Angle = 90.0!
        Me.LblLength06.CanGrow = False
        Me.LblLength06.Dpi = 254F
        Me.LblLength06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText06]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.LblLength06.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength06.LocationFloat = New DevExpress.Utils.PointFloat(530.0!, 320.0!)
        Me.LblLength06.Name = "LblLength06"
        Me.LblLength06.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength06.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength06.StylePriority.UseFont = False
        Me.LblLength06.StylePriority.UseTextAlignment = False
        Me.LblLength06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength06.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea06
        '
        Me.LblArea06.Angle = 90.0!
        Me.LblArea06.CanGrow = False
        Me.LblArea06.Dpi = 254F
        Me.LblArea06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText06]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.LblArea06.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea06.LocationFloat = New DevExpress.Utils.PointFloat(565.0!, 370.0!)
        Me.LblArea06.Name = "LblArea06"
        Me.LblArea06.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea06.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea06.StylePriority.UseFont = False
        Me.LblArea06.StylePriority.UseTextAlignment = False
        Me.LblArea06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea06.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit06
        '
        Me.LblAreaUnit06.Angle = 90.0!
        Me.LblAreaUnit06.CanGrow = False
        Me.LblAreaUnit06.Dpi = 254F
        Me.LblAreaUnit06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.LblAreaUnit06.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit06.LocationFloat = New DevExpress.Utils.PointFloat(565.0!, 335.0!)
        Me.LblAreaUnit06.Name = "LblAreaUnit06"
        Me.LblAreaUnit06.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit06.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit06.StylePriority.UseFont = False
        Me.LblAreaUnit06.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit06.Text = "م"
        Me.LblAreaUnit06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent06
        '
        Me.LblAreaExponent06.Angle = 90.0!
        Me.LblAreaExponent06.CanGrow = False
        Me.LblAreaExponent06.Dpi = 254F
        Me.LblAreaExponent06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.LblAreaExponent06.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent06.LocationFloat = New DevExpress.Utils.PointFloat(569.0!, 327.0!)
        Me.LblAreaExponent06.Name = "LblAreaExponent06"
        Me.LblAreaExponent06.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent06.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent06.StylePriority.UseFont = False
        Me.LblAreaExponent06.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent06.Text = "²"
        Me.LblAreaExponent06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence06
        '
        Me.LblSequence06.Angle = 90.0!
        Me.LblSequence06.CanGrow = False
        Me.LblSequence06.Dpi = 254F
        Me.LblSequence06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence06])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.LblSequence06.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence06.LocationFloat = New DevExpress.Utils.PointFloat(533.0!, 40.0!)
        Me.LblSequence06.Name = "LblSequence06"
        Me.LblSequence06.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence06.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence06.StylePriority.UseFont = False
        Me.LblSequence06.StylePriority.UseTextAlignment = False
        Me.LblSequence06.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine06
        '
        Me.DetailLine06.Dpi = 254F
        Me.DetailLine06.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow06]")})
        Me.DetailLine06.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine06.LocationFloat = New DevExpress.Utils.PointFloat(600.0!, 40.0!)
        Me.DetailLine06.Name = "DetailLine06"
        Me.DetailLine06.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow07
        '
        Me.BarCodeRow07.AutoModule = True
        Me.BarCodeRow07.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow07.Dpi = 254F
        Me.BarCodeRow07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode07]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.BarCodeRow07.LocationFloat = New DevExpress.Utils.PointFloat(605.0!, 315.0!)
        Me.BarCodeRow07.Name = "BarCodeRow07"
        Me.BarCodeRow07.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow07.ShowText = False
        Me.BarCodeRow07.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow07.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode07
        '
        Me.LblItemBarcode07.Angle = 90.0!
        Me.LblItemBarcode07.CanGrow = False
        Me.LblItemBarcode07.Dpi = 254F
        Me.LblItemBarcode07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode07]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.LblItemBarcode07.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode07.LocationFloat = New DevExpress.Utils.PointFloat(643.0!, 315.0!)
        Me.LblItemBarcode07.Name = "LblItemBarcode07"
        Me.LblItemBarcode07.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode07.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode07.StylePriority.UseFont = False
        Me.LblItemBarcode07.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode07.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension07
        '
        Me.LblDimension07.Angle = 90.0!
        Me.LblDimension07.CanGrow = False
        Me.LblDimension07.Dpi = 254F
        Me.LblDimension07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText07]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.LblDimension07.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension07.LocationFloat = New DevExpress.Utils.PointFloat(609.0!, 80.0!)
        Me.LblDimension07.Multiline = False
        Me.LblDimension07.Name = "LblDimension07"
        Me.LblDimension07.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension07.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension07.StylePriority.UseFont = False
        Me.LblDimension07.StylePriority.UseTextAlignment = False
        Me.LblDimension07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension07.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension07.WordWrap = False
        '
        'LblMultiply07
        '
        Me.LblMultiply07.Angle = 90.0!
        Me.LblMultiply07.CanGrow = False
        Me.LblMultiply07.Dpi = 254F
        Me.LblMultiply07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.LblMultiply07.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply07.LocationFloat = New DevExpress.Utils.PointFloat(605.0!, 395.0!)
        Me.LblMultiply07.Name = "LblMultiply07"
        Me.LblMultiply07.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply07.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply07.StylePriority.UseFont = False
        Me.LblMultiply07.StylePriority.UseTextAlignment = False
        Me.LblMultiply07.Text = "×"
        Me.LblMultiply07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength07
        '
        Me.LblLength07.Angle = 90.0!
        Me.LblLength07.CanGrow = False
        Me.LblLength07.Dpi = 254F
        Me.LblLength07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText07]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.LblLength07.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength07.LocationFloat = New DevExpress.Utils.PointFloat(605.0!, 320.0!)
        Me.LblLength07.Name = "LblLength07"
        Me.LblLength07.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength07.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength07.StylePriority.UseFont = False
        Me.LblLength07.StylePriority.UseTextAlignment = False
        Me.LblLength07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength07.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea07
        '
        Me.LblArea07.Angle = 90.0!
        Me.LblArea07.CanGrow = False
        Me.LblArea07.Dpi = 254F
        Me.LblArea07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText07]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.LblArea07.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea07.LocationFloat = New DevExpress.Utils.PointFloat(640.0!, 370.0!)
        Me.LblArea07.Name = "LblArea07"
        Me.LblArea07.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea07.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea07.StylePriority.UseFont = False
        Me.LblArea07.StylePriority.UseTextAlignment = False
        Me.LblArea07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea07.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit07
        '
        Me.LblAreaUnit07.Angle = 90.0!
        Me.LblAreaUnit07.CanGrow = False
        Me.LblAreaUnit07.Dpi = 254F
        Me.LblAreaUnit07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.LblAreaUnit07.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit07.LocationFloat = New DevExpress.Utils.PointFloat(640.0!, 335.0!)
        Me.LblAreaUnit07.Name = "LblAreaUnit07"
        Me.LblAreaUnit07.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit07.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit07.StylePriority.UseFont = False
        Me.LblAreaUnit07.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit07.Text = "م"
        Me.LblAreaUnit07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent07
        '
        Me.LblAreaExponent07.Angle = 90.0!
        Me.LblAreaExponent07.CanGrow = False
        Me.LblAreaExponent07.Dpi = 254F
        Me.LblAreaExponent07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.LblAreaExponent07.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent07.LocationFloat = New DevExpress.Utils.PointFloat(644.0!, 327.0!)
        Me.LblAreaExponent07.Name = "LblAreaExponent07"
        Me.LblAreaExponent07.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent07.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent07.StylePriority.UseFont = False
        Me.LblAreaExponent07.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent07.Text = "²"
        Me.LblAreaExponent07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence07
        '
        Me.LblSequence07.Angle = 90.0!
        Me.LblSequence07.CanGrow = False
        Me.LblSequence07.Dpi = 254F
        Me.LblSequence07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence07])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.LblSequence07.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence07.LocationFloat = New DevExpress.Utils.PointFloat(608.0!, 40.0!)
        Me.LblSequence07.Name = "LblSequence07"
        Me.LblSequence07.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence07.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence07.StylePriority.UseFont = False
        Me.LblSequence07.StylePriority.UseTextAlignment = False
        Me.LblSequence07.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine07
        '
        Me.DetailLine07.Dpi = 254F
        Me.DetailLine07.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow07]")})
        Me.DetailLine07.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine07.LocationFloat = New DevExpress.Utils.PointFloat(675.0!, 40.0!)
        Me.DetailLine07.Name = "DetailLine07"
        Me.DetailLine07.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow08
        '
        Me.BarCodeRow08.AutoModule = True
        Me.BarCodeRow08.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow08.Dpi = 254F
        Me.BarCodeRow08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode08]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.BarCodeRow08.LocationFloat = New DevExpress.Utils.PointFloat(680.0!, 315.0!)
        Me.BarCodeRow08.Name = "BarCodeRow08"
        Me.BarCodeRow08.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow08.ShowText = False
        Me.BarCodeRow08.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow08.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode08
        '
        Me.LblItemBarcode08.Angle = 90.0!
        Me.LblItemBarcode08.CanGrow = False
        Me.LblItemBarcode08.Dpi = 254F
        Me.LblItemBarcode08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode08]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.LblItemBarcode08.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode08.LocationFloat = New DevExpress.Utils.PointFloat(718.0!, 315.0!)
        Me.LblItemBarcode08.Name = "LblItemBarcode08"
        Me.LblItemBarcode08.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode08.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode08.StylePriority.UseFont = False
        Me.LblItemBarcode08.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode08.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension08
        '
        Me.LblDimension08.Angle = 90.0!
        Me.LblDimension08.CanGrow = False
        Me.LblDimension08.Dpi = 254F
        Me.LblDimension08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText08]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.LblDimension08.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension08.LocationFloat = New DevExpress.Utils.PointFloat(684.0!, 80.0!)
        Me.LblDimension08.Multiline = False
        Me.LblDimension08.Name = "LblDimension08"
        Me.LblDimension08.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension08.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension08.StylePriority.UseFont = False
        Me.LblDimension08.StylePriority.UseTextAlignment = False
        Me.LblDimension08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension08.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension08.WordWrap = False
        '
        'LblMultiply08
        '
        Me.LblMultiply08.Angle = 90.0!
        Me.LblMultiply08.CanGrow = False
        Me.LblMultiply08.Dpi = 254F
        Me.LblMultiply08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.LblMultiply08.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply08.LocationFloat = New DevExpress.Utils.PointFloat(680.0!, 395.0!)
        Me.LblMultiply08.Name = "LblMultiply08"
        Me.LblMultiply08.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply08.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply08.StylePriority.UseFont = False
        Me.LblMultiply08.StylePriority.UseTextAlignment = False
        Me.LblMultiply08.Text = "×"
        Me.LblMultiply08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength08
        '
        Me.LblLength08.Angle = 90.0!
        Me.LblLength08.CanGrow = False
        Me.LblLength08.Dpi = 254F
        Me.LblLength08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText08]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.LblLength08.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength08.LocationFloat = New DevExpress.Utils.PointFloat(680.0!, 320.0!)
        Me.LblLength08.Name = "LblLength08"
        Me.LblLength08.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength08.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength08.StylePriority.UseFont = False
        Me.LblLength08.StylePriority.UseTextAlignment = False
        Me.LblLength08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength08.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea08
        '
        Me.LblArea08.Angle = 90.0!
        Me.LblArea08.CanGrow = False
        Me.LblArea08.Dpi = 254F
        Me.LblArea08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText08]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.LblArea08.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea08.LocationFloat = New DevExpress.Utils.PointFloat(715.0!, 370.0!)
        Me.LblArea08.Name = "LblArea08"
        Me.LblArea08.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea08.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea08.StylePriority.UseFont = False
        Me.LblArea08.StylePriority.UseTextAlignment = False
        Me.LblArea08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea08.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit08
        '
        Me.LblAreaUnit08.Angle = 90.0!
        Me.LblAreaUnit08.CanGrow = False
        Me.LblAreaUnit08.Dpi = 254F
        Me.LblAreaUnit08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.LblAreaUnit08.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit08.LocationFloat = New DevExpress.Utils.PointFloat(715.0!, 335.0!)
        Me.LblAreaUnit08.Name = "LblAreaUnit08"
        Me.LblAreaUnit08.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit08.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit08.StylePriority.UseFont = False
        Me.LblAreaUnit08.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit08.Text = "م"
        Me.LblAreaUnit08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent08
        '
        Me.LblAreaExponent08.Angle = 90.0!
        Me.LblAreaExponent08.CanGrow = False
        Me.LblAreaExponent08.Dpi = 254F
        Me.LblAreaExponent08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.LblAreaExponent08.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent08.LocationFloat = New DevExpress.Utils.PointFloat(719.0!, 327.0!)
        Me.LblAreaExponent08.Name = "LblAreaExponent08"
        Me.LblAreaExponent08.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent08.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent08.StylePriority.UseFont = False
        Me.LblAreaExponent08.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent08.Text = "²"
        Me.LblAreaExponent08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence08
        '
        Me.LblSequence08.Angle = 90.0!
        Me.LblSequence08.CanGrow = False
        Me.LblSequence08.Dpi = 254F
        Me.LblSequence08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence08])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.LblSequence08.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence08.LocationFloat = New DevExpress.Utils.PointFloat(683.0!, 40.0!)
        Me.LblSequence08.Name = "LblSequence08"
        Me.LblSequence08.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence08.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence08.StylePriority.UseFont = False
        Me.LblSequence08.StylePriority.UseTextAlignment = False
        Me.LblSequence08.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine08
        '
        Me.DetailLine08.Dpi = 254F
        Me.DetailLine08.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow08]")})
        Me.DetailLine08.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine08.LocationFloat = New DevExpress.Utils.PointFloat(750.0!, 40.0!)
        Me.DetailLine08.Name = "DetailLine08"
        Me.DetailLine08.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow09
        '
        Me.BarCodeRow09.AutoModule = True
        Me.BarCodeRow09.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow09.Dpi = 254F
        Me.BarCodeRow09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode09]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.BarCodeRow09.LocationFloat = New DevExpress.Utils.PointFloat(755.0!, 315.0!)
        Me.BarCodeRow09.Name = "BarCodeRow09"
        Me.BarCodeRow09.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow09.ShowText = False
        Me.BarCodeRow09.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow09.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode09
        '
        Me.LblItemBarcode09.Angle = 90.0!
        Me.LblItemBarcode09.CanGrow = False
        Me.LblItemBarcode09.Dpi = 254F
        Me.LblItemBarcode09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode09]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.LblItemBarcode09.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode09.LocationFloat = New DevExpress.Utils.PointFloat(793.0!, 315.0!)
        Me.LblItemBarcode09.Name = "LblItemBarcode09"
        Me.LblItemBarcode09.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode09.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode09.StylePriority.UseFont = False
        Me.LblItemBarcode09.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode09.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension09
        '
        Me.LblDimension09.Angle = 90.0!
        Me.LblDimension09.CanGrow = False
        Me.LblDimension09.Dpi = 254F
        Me.LblDimension09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText09]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.LblDimension09.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension09.LocationFloat = New DevExpress.Utils.PointFloat(759.0!, 80.0!)
        Me.LblDimension09.Multiline = False
        Me.LblDimension09.Name = "LblDimension09"
        Me.LblDimension09.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension09.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension09.StylePriority.UseFont = False
        Me.LblDimension09.StylePriority.UseTextAlignment = False
        Me.LblDimension09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension09.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension09.WordWrap = False
        '
        'LblMultiply09
        '
        Me.LblMultiply09.Angle = 90.0!
        Me.LblMultiply09.CanGrow = False
        Me.LblMultiply09.Dpi = 254F
        Me.LblMultiply09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.LblMultiply09.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply09.LocationFloat = New DevExpress.Utils.PointFloat(755.0!, 395.0!)
        Me.LblMultiply09.Name = "LblMultiply09"
        Me.LblMultiply09.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply09.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply09.StylePriority.UseFont = False
        Me.LblMultiply09.StylePriority.UseTextAlignment = False
        Me.LblMultiply09.Text = "×"
        Me.LblMultiply09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength09
        '
        Me.LblLength09.Angle = 90.0!
        Me.LblLength09.CanGrow = False
        Me.LblLength09.Dpi = 254F
        Me.LblLength09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText09]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.LblLength09.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength09.LocationFloat = New DevExpress.Utils.PointFloat(755.0!, 320.0!)
        Me.LblLength09.Name = "LblLength09"
        Me.LblLength09.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength09.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength09.StylePriority.UseFont = False
        Me.LblLength09.StylePriority.UseTextAlignment = False
        Me.LblLength09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength09.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea09
        '
        Me.LblArea09.Angle = 90.0!
        Me.LblArea09.CanGrow = False
        Me.LblArea09.Dpi = 254F
        Me.LblArea09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText09]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.LblArea09.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea09.LocationFloat = New DevExpress.Utils.PointFloat(790.0!, 370.0!)
        Me.LblArea09.Name = "LblArea09"
        Me.LblArea09.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea09.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea09.StylePriority.UseFont = False
        Me.LblArea09.StylePriority.UseTextAlignment = False
        Me.LblArea09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea09.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit09
        '
        Me.LblAreaUnit09.Angle = 90.0!
        Me.LblAreaUnit09.CanGrow = False
        Me.LblAreaUnit09.Dpi = 254F
        Me.LblAreaUnit09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.LblAreaUnit09.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit09.LocationFloat = New DevExpress.Utils.PointFloat(790.0!, 335.0!)
        Me.LblAreaUnit09.Name = "LblAreaUnit09"
        Me.LblAreaUnit09.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit09.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit09.StylePriority.UseFont = False
        Me.LblAreaUnit09.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit09.Text = "م"
        Me.LblAreaUnit09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent09
        '
        Me.LblAreaExponent09.Angle = 90.0!
        Me.LblAreaExponent09.CanGrow = False
        Me.LblAreaExponent09.Dpi = 254F
        Me.LblAreaExponent09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.LblAreaExponent09.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent09.LocationFloat = New DevExpress.Utils.PointFloat(794.0!, 327.0!)
        Me.LblAreaExponent09.Name = "LblAreaExponent09"
        Me.LblAreaExponent09.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent09.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent09.StylePriority.UseFont = False
        Me.LblAreaExponent09.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent09.Text = "²"
        Me.LblAreaExponent09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence09
        '
        Me.LblSequence09.Angle = 90.0!
        Me.LblSequence09.CanGrow = False
        Me.LblSequence09.Dpi = 254F
        Me.LblSequence09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence09])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.LblSequence09.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence09.LocationFloat = New DevExpress.Utils.PointFloat(758.0!, 40.0!)
        Me.LblSequence09.Name = "LblSequence09"
        Me.LblSequence09.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence09.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence09.StylePriority.UseFont = False
        Me.LblSequence09.StylePriority.UseTextAlignment = False
        Me.LblSequence09.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine09
        '
        Me.DetailLine09.Dpi = 254F
        Me.DetailLine09.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow09]")})
        Me.DetailLine09.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine09.LocationFloat = New DevExpress.Utils.PointFloat(825.0!, 40.0!)
        Me.DetailLine09.Name = "DetailLine09"
        Me.DetailLine09.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'BarCodeRow10
        '
        Me.BarCodeRow10.AutoModule = True
        Me.BarCodeRow10.BarCodeOrientation = DevExpress.XtraPrinting.BarCode.BarCodeOrientation.RotateLeft
        Me.BarCodeRow10.Dpi = 254F
        Me.BarCodeRow10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode10]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.BarCodeRow10.LocationFloat = New DevExpress.Utils.PointFloat(830.0!, 315.0!)
        Me.BarCodeRow10.Name = "BarCodeRow10"
        Me.BarCodeRow10.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 254.0!)
        Me.BarCodeRow10.ShowText = False
        Me.BarCodeRow10.SizeF = New System.Drawing.SizeF(38.0!, 235.0!)
        Me.BarCodeRow10.Symbology = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.BarCodeRow10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblItemBarcode10
        '
        Me.LblItemBarcode10.Angle = 90.0!
        Me.LblItemBarcode10.CanGrow = False
        Me.LblItemBarcode10.Dpi = 254F
        Me.LblItemBarcode10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode10]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.LblItemBarcode10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.LblItemBarcode10.LocationFloat = New DevExpress.Utils.PointFloat(868.0!, 315.0!)
        Me.LblItemBarcode10.Name = "LblItemBarcode10"
        Me.LblItemBarcode10.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblItemBarcode10.SizeF = New System.Drawing.SizeF(22.0!, 235.0!)
        Me.LblItemBarcode10.StylePriority.UseFont = False
        Me.LblItemBarcode10.StylePriority.UseTextAlignment = False
        Me.LblItemBarcode10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblItemBarcode10.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblDimension10
        '
        Me.LblDimension10.Angle = 90.0!
        Me.LblDimension10.CanGrow = False
        Me.LblDimension10.Dpi = 254F
        Me.LblDimension10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DimensionText10]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.LblDimension10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblDimension10.LocationFloat = New DevExpress.Utils.PointFloat(834.0!, 80.0!)
        Me.LblDimension10.Multiline = False
        Me.LblDimension10.Name = "LblDimension10"
        Me.LblDimension10.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDimension10.SizeF = New System.Drawing.SizeF(55.0!, 235.0!)
        Me.LblDimension10.StylePriority.UseFont = False
        Me.LblDimension10.StylePriority.UseTextAlignment = False
        Me.LblDimension10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblDimension10.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        Me.LblDimension10.WordWrap = False
        '
        'LblMultiply10
        '
        Me.LblMultiply10.Angle = 90.0!
        Me.LblMultiply10.CanGrow = False
        Me.LblMultiply10.Dpi = 254F
        Me.LblMultiply10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.LblMultiply10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblMultiply10.LocationFloat = New DevExpress.Utils.PointFloat(830.0!, 395.0!)
        Me.LblMultiply10.Name = "LblMultiply10"
        Me.LblMultiply10.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblMultiply10.SizeF = New System.Drawing.SizeF(33.0!, 25.0!)
        Me.LblMultiply10.StylePriority.UseFont = False
        Me.LblMultiply10.StylePriority.UseTextAlignment = False
        Me.LblMultiply10.Text = "×"
        Me.LblMultiply10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblLength10
        '
        Me.LblLength10.Angle = 90.0!
        Me.LblLength10.CanGrow = False
        Me.LblLength10.Dpi = 254F
        Me.LblLength10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText10]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.LblLength10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblLength10.LocationFloat = New DevExpress.Utils.PointFloat(830.0!, 320.0!)
        Me.LblLength10.Name = "LblLength10"
        Me.LblLength10.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblLength10.SizeF = New System.Drawing.SizeF(33.0!, 75.0!)
        Me.LblLength10.StylePriority.UseFont = False
        Me.LblLength10.StylePriority.UseTextAlignment = False
        Me.LblLength10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblLength10.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblArea10
        '
        Me.LblArea10.Angle = 90.0!
        Me.LblArea10.CanGrow = False
        Me.LblArea10.Dpi = 254F
        Me.LblArea10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaValueText10]"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.LblArea10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblArea10.LocationFloat = New DevExpress.Utils.PointFloat(865.0!, 370.0!)
        Me.LblArea10.Name = "LblArea10"
        Me.LblArea10.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblArea10.SizeF = New System.Drawing.SizeF(33.0!, 125.0!)
        Me.LblArea10.StylePriority.UseFont = False
        Me.LblArea10.StylePriority.UseTextAlignment = False
        Me.LblArea10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblArea10.TextFitMode = DevExpress.XtraReports.UI.TextFitMode.ShrinkOnly
        '
        'LblAreaUnit10
        '
        Me.LblAreaUnit10.Angle = 90.0!
        Me.LblAreaUnit10.CanGrow = False
        Me.LblAreaUnit10.Dpi = 254F
        Me.LblAreaUnit10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.LblAreaUnit10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaUnit10.LocationFloat = New DevExpress.Utils.PointFloat(865.0!, 335.0!)
        Me.LblAreaUnit10.Name = "LblAreaUnit10"
        Me.LblAreaUnit10.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblAreaUnit10.SizeF = New System.Drawing.SizeF(33.0!, 35.0!)
        Me.LblAreaUnit10.StylePriority.UseFont = False
        Me.LblAreaUnit10.StylePriority.UseTextAlignment = False
        Me.LblAreaUnit10.Text = "م"
        Me.LblAreaUnit10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblAreaExponent10
        '
        Me.LblAreaExponent10.Angle = 90.0!
        Me.LblAreaExponent10.CanGrow = False
        Me.LblAreaExponent10.Dpi = 254F
        Me.LblAreaExponent10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.LblAreaExponent10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblAreaExponent10.LocationFloat = New DevExpress.Utils.PointFloat(869.0!, 327.0!)
        Me.LblAreaExponent10.Name = "LblAreaExponent10"
        Me.LblAreaExponent10.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblAreaExponent10.SizeF = New System.Drawing.SizeF(20.0!, 15.0!)
        Me.LblAreaExponent10.StylePriority.UseFont = False
        Me.LblAreaExponent10.StylePriority.UseTextAlignment = False
        Me.LblAreaExponent10.Text = "²"
        Me.LblAreaExponent10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'LblSequence10
        '
        Me.LblSequence10.Angle = 90.0!
        Me.LblSequence10.CanGrow = False
        Me.LblSequence10.Dpi = 254F
        Me.LblSequence10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0}.', [Sequence10])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.LblSequence10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSequence10.LocationFloat = New DevExpress.Utils.PointFloat(833.0!, 40.0!)
        Me.LblSequence10.Name = "LblSequence10"
        Me.LblSequence10.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.LblSequence10.SizeF = New System.Drawing.SizeF(55.0!, 40.0!)
        Me.LblSequence10.StylePriority.UseFont = False
        Me.LblSequence10.StylePriority.UseTextAlignment = False
        Me.LblSequence10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailLine10
        '
        Me.DetailLine10.Dpi = 254F
        Me.DetailLine10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "[HasRow10]")})
        Me.DetailLine10.LineDirection = DevExpress.XtraReports.UI.LineDirection.BackSlant
        Me.DetailLine10.LocationFloat = New DevExpress.Utils.PointFloat(900.0!, 40.0!)
        Me.DetailLine10.Name = "DetailLine10"
        Me.DetailLine10.SizeF = New System.Drawing.SizeF(2.0!, 510.0!)
        '
        'ItemName
        '
        Me.ItemName.AllowNull = True
        Me.ItemName.Description = "اسم الصنف"
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Visible = False
        '
        'ItemNameLine2
        '
        Me.ItemNameLine2.AllowNull = True
        Me.ItemNameLine2.Description = "اسم الصنف - السطر الثاني"
        Me.ItemNameLine2.Name = "ItemNameLine2"
        Me.ItemNameLine2.Visible = False
        '
        'PackageBarcode
        '
        Me.PackageBarcode.AllowNull = True
        Me.PackageBarcode.Description = "رقم الحزمة"
        Me.PackageBarcode.Name = "PackageBarcode"
        Me.PackageBarcode.Visible = False
        '
        'TotalArea
        '
        Me.TotalArea.AllowNull = True
        Me.TotalArea.Description = "إجمالي مساحة الحزمة"
        Me.TotalArea.Name = "TotalArea"
        Me.TotalArea.Visible = False
        '
        'RptBarcodeLabelHozmaDetails
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.PageHeader, Me.Detail, Me.PageFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.Landscape = False
        Me.Margins = New DevExpress.Drawing.DXMargins(0.0!, 0.0!, 0.0!, 0.0!)
        Me.PageHeight = 600
        Me.PageWidth = 1000
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Me.PaperName = "Zebra 100x60 mm"
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.ItemName, Me.ItemNameLine2, Me.PackageBarcode, Me.TotalArea})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.No
        Me.SnapGridSize = 10.0!
        Me.Version = "24.2"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
