<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Class RptFatoraReceipt
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim QRCodeGS1Generator1 As DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator = New DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTable2 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrHesabInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFatoraAlKhasm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFatoraTotal = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine4 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFatoraAlsafy = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFinalAlsafy = New DevExpress.XtraReports.UI.XRLabel()
        Me.Titel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraPCs = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Note = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.LblTreeMelsavel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraNote = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraID = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TreeName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FinalAlsafy = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraInfo = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 0.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 0.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable2})
        Me.Detail.HeightF = 28.05404!
        Me.Detail.Name = "Detail"
        Me.Detail.StylePriority.UseFont = False
        Me.Detail.StylePriority.UseTextAlignment = False
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrTable2
        '
        Me.XrTable2.Font = New DevExpress.Drawing.DXFont("segoe ui", 9.75!)
        Me.XrTable2.LocationFloat = New DevExpress.Utils.PointFloat(5.208284!, 0.0!)
        Me.XrTable2.Name = "XrTable2"
        Me.XrTable2.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow2})
        Me.XrTable2.SizeF = New System.Drawing.SizeF(272.5993!, 23.88093!)
        Me.XrTable2.StylePriority.UseFont = False
        '
        'XrTableRow2
        '
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell8, Me.XrTableCell5})
        Me.XrTableRow2.Name = "XrTableRow2"
        Me.XrTableRow2.Weight = 11.5R
        '
        'XrTableCell8
        '
        Me.XrTableCell8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Font.Bold", "Not IsNullOrEmpty([ItemName])"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "' - ' + [ItemName] + ' .' + NewLine() +  " & Global.Microsoft.VisualBasic.ChrW(10) & "'   ' +FormatString('{0:#.00}',[FatoraKmia]) + ' ' + [UnitName] + ' × ' + [Sar] + ' د.ل . '  + NewLine() + [ItemAledafat]")})
        Me.XrTableCell8.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrTableCell8.Multiline = True
        Me.XrTableCell8.Name = "XrTableCell8"
        Me.XrTableCell8.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrTableCell8.StylePriority.UseFont = False
        Me.XrTableCell8.StylePriority.UseTextAlignment = False
        Me.XrTableCell8.Text = "XrTableCell8"
        Me.XrTableCell8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrTableCell8.Weight = 0.9431522326154158R
        '
        'XrTableCell5
        '
        Me.XrTableCell5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sum]  + ' د.ل . '")})
        Me.XrTableCell5.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell5.Multiline = True
        Me.XrTableCell5.Name = "XrTableCell5"
        Me.XrTableCell5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrTableCell5.StylePriority.UseFont = False
        Me.XrTableCell5.StylePriority.UseTextAlignment = False
        Me.XrTableCell5.Text = "XrTableCell5"
        Me.XrTableCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrTableCell5.TextFormatString = "{0:N2}"
        Me.XrTableCell5.Weight = 0.4183298516204008R
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.Logo})
        Me.ReportHeader.HeightF = 112.745!
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.StylePriority.UseFont = False
        Me.ReportHeader.StylePriority.UseTextAlignment = False
        Me.ReportHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Logo
        '
        Me.Logo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[Logo]")})
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(9.997175!, 1.869949E-05!)
        Me.Logo.Name = "Logo"
        Me.Logo.SizeF = New System.Drawing.SizeF(259.6788!, 112.745!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel2
        '
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraNote")})
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(5.212378!, 131.1747!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.CanGrow = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(272.595!, 19.53125!)
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.StylePriority.UseTextAlignment = False
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLine1
        '
        Me.XrLine1.LineStyle = DevExpress.Drawing.DXDashStyle.Dash
        Me.XrLine1.LineWidth = 0.5!
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(5.210184!, 150.7059!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(272.5994!, 10.38463!)
        '
        'XrHesabInfo
        '
        Me.XrHesabInfo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الحــســـاب : ' + ?TreeName + NewLine() + ?LblTreeMelsavel")})
        Me.XrHesabInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrHesabInfo.LocationFloat = New DevExpress.Utils.PointFloat(5.208075!, 111.54!)
        Me.XrHesabInfo.Multiline = True
        Me.XrHesabInfo.Name = "XrHesabInfo"
        Me.XrHesabInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrHesabInfo.SizeF = New System.Drawing.SizeF(272.5994!, 19.63464!)
        Me.XrHesabInfo.StylePriority.UseFont = False
        Me.XrHesabInfo.StylePriority.UseTextAlignment = False
        Me.XrHesabInfo.Text = "XrLabel5"
        Me.XrHesabInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel20
        '
        Me.XrLabel20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'المستخدم : ' + ?UserName ")})
        Me.XrLabel20.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(5.208069!, 91.0219!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(133.3502!, 19.63463!)
        Me.XrLabel20.StylePriority.UseFont = False
        Me.XrLabel20.StylePriority.UseTextAlignment = False
        Me.XrLabel20.Text = ": الحساب"
        Me.XrLabel20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel4
        '
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0:dd/MM/yyyy HH:mm:ss}',[DocumentDate] + [SaveTime]) ")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.25!)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(138.5583!, 91.0219!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(139.2491!, 19.63463!)
        Me.XrLabel4.StylePriority.UseFont = False
        Me.XrLabel4.StylePriority.UseTextAlignment = False
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel9
        '
        Me.XrLabel9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress")})
        Me.XrLabel9.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(5.212319!, 38.6533!)
        Me.XrLabel9.Multiline = True
        Me.XrLabel9.Name = "XrLabel9"
        Me.XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel9.SizeF = New System.Drawing.SizeF(272.5966!, 24.16034!)
        Me.XrLabel9.StylePriority.UseFont = False
        Me.XrLabel9.StylePriority.UseTextAlignment = False
        Me.XrLabel9.Text = "XrLabel10"
        Me.XrLabel9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel12
        '
        Me.XrLabel12.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitel  + ?FatoraID ")})
        Me.XrLabel12.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel12.LocationFloat = New DevExpress.Utils.PointFloat(5.208075!, 62.81359!)
        Me.XrLabel12.Multiline = True
        Me.XrLabel12.Name = "XrLabel12"
        Me.XrLabel12.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel12.SizeF = New System.Drawing.SizeF(272.5993!, 28.20836!)
        Me.XrLabel12.StylePriority.UseFont = False
        Me.XrLabel12.StylePriority.UseTextAlignment = False
        Me.XrLabel12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel1
        '
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 20.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(5.208166!, 0.0!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(272.5993!, 38.65321!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.Text = "XrLabel1"
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.BarCode_label, Me.XrInfo, Me.XrLabel13, Me.XrFatoraAlKhasm, Me.XrFatoraTotal, Me.XrLine4, Me.XrLabel6, Me.XrLabel3, Me.XrFatoraAlsafy, Me.XrLabel16, Me.XrLine2, Me.XrLabel8, Me.XrFinalAlsafy})
        Me.ReportFooter.HeightF = 232.8866!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.StylePriority.UseFont = False
        Me.ReportFooter.StylePriority.UseTextAlignment = False
        Me.ReportFooter.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrInfo
        '
        Me.XrInfo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraInfo")})
        Me.XrInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfo.LocationFloat = New DevExpress.Utils.PointFloat(5.212512!, 84.23561!)
        Me.XrInfo.Multiline = True
        Me.XrInfo.Name = "XrInfo"
        Me.XrInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrInfo.SizeF = New System.Drawing.SizeF(272.595!, 19.53125!)
        Me.XrInfo.StylePriority.UseFont = False
        Me.XrInfo.StylePriority.UseTextAlignment = False
        Me.XrInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel13
        '
        Me.XrLabel13.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FatoraTalabyaType]")})
        Me.XrLabel13.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(208.8511!, 10.38461!)
        Me.XrLabel13.Multiline = True
        Me.XrLabel13.Name = "XrLabel13"
        Me.XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel13.SizeF = New System.Drawing.SizeF(68.95636!, 19.63462!)
        Me.XrLabel13.StylePriority.UseFont = False
        Me.XrLabel13.StylePriority.UseTextAlignment = False
        Me.XrLabel13.Text = "XrLabel4"
        Me.XrLabel13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrFatoraAlKhasm
        '
        Me.XrFatoraAlKhasm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الخصـم : ' + [CurrFatoraAlkhasm]  + ' د.ل . '")})
        Me.XrFatoraAlKhasm.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrFatoraAlKhasm.LocationFloat = New DevExpress.Utils.PointFloat(144.4616!, 61.60099!)
        Me.XrFatoraAlKhasm.Multiline = True
        Me.XrFatoraAlKhasm.Name = "XrFatoraAlKhasm"
        Me.XrFatoraAlKhasm.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFatoraAlKhasm.SizeF = New System.Drawing.SizeF(133.3502!, 19.63462!)
        Me.XrFatoraAlKhasm.StylePriority.UseFont = False
        Me.XrFatoraAlKhasm.StylePriority.UseTextAlignment = False
        Me.XrFatoraAlKhasm.Text = "الخصـــــــم :"
        Me.XrFatoraAlKhasm.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrFatoraTotal
        '
        Me.XrFatoraTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'المجمـوع : ' + [CurrFatoraTotal]  + ' د.ل . '")})
        Me.XrFatoraTotal.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrFatoraTotal.LocationFloat = New DevExpress.Utils.PointFloat(5.208221!, 61.60099!)
        Me.XrFatoraTotal.Multiline = True
        Me.XrFatoraTotal.Name = "XrFatoraTotal"
        Me.XrFatoraTotal.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFatoraTotal.SizeF = New System.Drawing.SizeF(133.3502!, 19.63462!)
        Me.XrFatoraTotal.StylePriority.UseFont = False
        Me.XrFatoraTotal.StylePriority.UseTextAlignment = False
        Me.XrFatoraTotal.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLine4
        '
        Me.XrLine4.LineStyle = DevExpress.Drawing.DXDashStyle.Dash
        Me.XrLine4.LineWidth = 0.5!
        Me.XrLine4.LocationFloat = New DevExpress.Utils.PointFloat(5.212418!, 30.01925!)
        Me.XrLine4.Name = "XrLine4"
        Me.XrLine4.SizeF = New System.Drawing.SizeF(272.5994!, 10.38463!)
        '
        'XrLabel6
        '
        Me.XrLabel6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الكمية :  ' + FormatString('{0:#}',?FatoraPCs) " & Global.Microsoft.VisualBasic.ChrW(10))})
        Me.XrLabel6.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(5.208221!, 10.38462!)
        Me.XrLabel6.Multiline = True
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(133.3502!, 19.63462!)
        Me.XrLabel6.StylePriority.UseFont = False
        Me.XrLabel6.StylePriority.UseTextAlignment = False
        Me.XrLabel6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel3
        '
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(87.94962!, 123.8807!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(108.4229!, 18.7108!)
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.Text = "  شـركـة المثـال للبرمجيـات "
        '
        'XrFatoraAlsafy
        '
        Me.XrFatoraAlsafy.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrFatoraAlsafy]  + ' د.ل . '")})
        Me.XrFatoraAlsafy.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFatoraAlsafy.LocationFloat = New DevExpress.Utils.PointFloat(144.4616!, 40.40393!)
        Me.XrFatoraAlsafy.Multiline = True
        Me.XrFatoraAlsafy.Name = "XrFatoraAlsafy"
        Me.XrFatoraAlsafy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFatoraAlsafy.SizeF = New System.Drawing.SizeF(133.3459!, 21.19712!)
        Me.XrFatoraAlsafy.StylePriority.UseBackColor = False
        Me.XrFatoraAlsafy.StylePriority.UseFont = False
        Me.XrFatoraAlsafy.StylePriority.UseTextAlignment = False
        Me.XrFatoraAlsafy.Text = "XrLabel5"
        Me.XrFatoraAlsafy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrFatoraAlsafy.TextFormatString = "{0:N2}"
        '
        'XrLabel16
        '
        Me.XrLabel16.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(5.208221!, 40.40387!)
        Me.XrLabel16.Multiline = True
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(133.3502!, 21.19712!)
        Me.XrLabel16.StylePriority.UseFont = False
        Me.XrLabel16.StylePriority.UseTextAlignment = False
        Me.XrLabel16.Text = "الصافـي :"
        Me.XrLabel16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLine2
        '
        Me.XrLine2.LineStyle = DevExpress.Drawing.DXDashStyle.Dash
        Me.XrLine2.LineWidth = 0.5!
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(5.20827!, 0.0!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(272.5994!, 10.38463!)
        '
        'XrLabel8
        '
        Me.XrLabel8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Note")})
        Me.XrLabel8.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel8.LocationFloat = New DevExpress.Utils.PointFloat(5.20822!, 104.7669!)
        Me.XrLabel8.Multiline = True
        Me.XrLabel8.Name = "XrLabel8"
        Me.XrLabel8.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel8.SizeF = New System.Drawing.SizeF(272.5993!, 19.11379!)
        Me.XrLabel8.StylePriority.UseFont = False
        '
        'XrFinalAlsafy
        '
        Me.XrFinalAlsafy.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FinalAlsafy")})
        Me.XrFinalAlsafy.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFinalAlsafy.LocationFloat = New DevExpress.Utils.PointFloat(144.4616!, 40.40393!)
        Me.XrFinalAlsafy.Multiline = True
        Me.XrFinalAlsafy.Name = "XrFinalAlsafy"
        Me.XrFinalAlsafy.Visible = False
        Me.XrFinalAlsafy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFinalAlsafy.SizeF = New System.Drawing.SizeF(133.3459!, 21.19712!)
        Me.XrFinalAlsafy.StylePriority.UseBackColor = False
        Me.XrFinalAlsafy.StylePriority.UseFont = False
        Me.XrFinalAlsafy.StylePriority.UseTextAlignment = False
        Me.XrFinalAlsafy.Text = "XrFinalAlsafy"
        Me.XrFinalAlsafy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrFinalAlsafy.TextFormatString = "{0:N2}"
        '
        'Titel
        '
        Me.Titel.AllowNull = True
        Me.Titel.Description = "Titel"
        Me.Titel.Name = "Titel"
        Me.Titel.Visible = False
        '
        'FatoraPCs
        '
        Me.FatoraPCs.AllowNull = True
        Me.FatoraPCs.Description = "FatoraPCs"
        Me.FatoraPCs.Name = "FatoraPCs"
        Me.FatoraPCs.Visible = False
        '
        'Adress
        '
        Me.Adress.AllowNull = True
        Me.Adress.Description = "Adress"
        Me.Adress.Name = "Adress"
        Me.Adress.Visible = False
        '
        'Note
        '
        Me.Note.AllowNull = True
        Me.Note.Description = "Note"
        Me.Note.Name = "Note"
        Me.Note.Visible = False
        '
        'UserName
        '
        Me.UserName.AllowNull = True
        Me.UserName.Description = "UserName"
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        '
        'LblTreeMelsavel
        '
        Me.LblTreeMelsavel.AllowNull = True
        Me.LblTreeMelsavel.Description = "LblTreeMelsavel"
        Me.LblTreeMelsavel.Name = "LblTreeMelsavel"
        Me.LblTreeMelsavel.Visible = False
        '
        'FatoraNote
        '
        Me.FatoraNote.AllowNull = True
        Me.FatoraNote.Description = "FatoraNote"
        Me.FatoraNote.Name = "FatoraNote"
        Me.FatoraNote.Visible = False
        '
        'FatoraTitel
        '
        Me.FatoraTitel.AllowNull = True
        Me.FatoraTitel.Description = "FatoraTitel"
        Me.FatoraTitel.Name = "FatoraTitel"
        Me.FatoraTitel.Visible = False
        '
        'ReportTitel
        '
        Me.ReportTitel.AllowNull = True
        Me.ReportTitel.Description = "ReportTitel"
        Me.ReportTitel.Name = "ReportTitel"
        Me.ReportTitel.Visible = False
        '
        'FatoraID
        '
        Me.FatoraID.AllowNull = True
        Me.FatoraID.Description = "FatoraID"
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Visible = False
        '
        'TreeName
        '
        Me.TreeName.AllowNull = True
        Me.TreeName.Description = "TreeName"
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Visible = False
        '
        'FinalAlsafy
        '
        Me.FinalAlsafy.AllowNull = True
        Me.FinalAlsafy.Description = "FinalAlsafy"
        Me.FinalAlsafy.Name = "FinalAlsafy"
        Me.FinalAlsafy.Visible = False
        '
        'FatoraInfo
        '
        Me.FatoraInfo.AllowNull = True
        Me.FatoraInfo.Description = "TreeInfo"
        Me.FatoraInfo.Name = "FatoraInfo"
        Me.FatoraInfo.Visible = False
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel2, Me.XrLine1, Me.XrHesabInfo, Me.XrLabel20, Me.XrLabel4, Me.XrLabel9, Me.XrLabel12, Me.XrLabel1})
        Me.PageHeader.HeightF = 161.0905!
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.CanGrow = True
        '
        'BarCode_label
        '
        Me.BarCode_label.AutoModule = True
        Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocumentType] + '-' + [FatoraID]")})
        Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(87.94962!, 142.5915!)
        Me.BarCode_label.Name = "BarCode_label"
        Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.BarCode_label.ShowText = False
        Me.BarCode_label.SizeF = New System.Drawing.SizeF(108.4229!, 90.29518!)
        Me.BarCode_label.StylePriority.UseFont = False
        Me.BarCode_label.StylePriority.UseTextAlignment = False
        Me.BarCode_label.Symbology = QRCodeGS1Generator1
        Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'RptFatoraReceipt
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.ReportFooter, Me.PageHeader})
        Me.Margins = New DevExpress.Drawing.DXMargins(1.0!, 0.0!, 0.0!, 0.0!)
        Me.PageHeight = 826
        Me.PageWidth = 283
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Me.PaperName = "80(72.1) x 210 mm"
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Titel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraPCs, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Note, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.UserName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.LblTreeMelsavel, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.Titel, Me.FatoraPCs, Me.Adress, Me.Note, Me.UserName, Me.LblTreeMelsavel, Me.FatoraNote, Me.FatoraTitel, Me.ReportTitel, Me.FatoraID, Me.TreeName, Me.FinalAlsafy, Me.FatoraInfo})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents Titel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraPCs As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Note As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrTable2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell8 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrLabel12 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrFatoraAlsafy As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLabel8 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents LblTreeMelsavel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLabel9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel20 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents FatoraNote As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrHesabInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine4 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrFatoraAlKhasm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrFatoraTotal As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel13 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FatoraID As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TreeName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrFinalAlsafy As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FinalAlsafy As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraInfo As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
End Class
