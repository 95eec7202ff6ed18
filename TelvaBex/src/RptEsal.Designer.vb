<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptEsal
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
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
        Dim QrGsCode As New DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.TreeName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle2 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle3 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.CharTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.FatoraNote = New DevExpress.XtraReports.Parameters.Parameter()
        Me.LblTreeMelsavel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraPCs = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrLabel21 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrLabelNo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel11 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Note = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrHesabInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel18 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel19 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrAlkhasm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelAlkhasm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrEsalAlQema = New DevExpress.XtraReports.UI.XRLabel()
        Me.Adress_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TreeName2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrLabel24 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel23 = New DevExpress.XtraReports.UI.XRLabel()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        Me.XrLblTreeMelsavel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelUserSing = New DevExpress.XtraReports.UI.XRLabel()
        Me.UserSingImage = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Sig = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 19.37501!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 10.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'TreeName
        '
        Me.TreeName.AllowNull = True
        Me.TreeName.Description = "اسـم الـحـسـاب"
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Visible = False
        '
        'XrControlStyle1
        '
        Me.XrControlStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrControlStyle1.Name = "XrControlStyle1"
        Me.XrControlStyle1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'XrControlStyle2
        '
        Me.XrControlStyle2.Name = "XrControlStyle2"
        Me.XrControlStyle2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'XrControlStyle3
        '
        Me.XrControlStyle3.Name = "XrControlStyle3"
        Me.XrControlStyle3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'CharTotal
        '
        Me.CharTotal.AllowNull = True
        Me.CharTotal.Description = "المبلغ بالحروف"
        Me.CharTotal.Name = "CharTotal"
        Me.CharTotal.Visible = False
        '
        'XrLabel3
        '
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(6.103516E-05!, 325.7145!)
        Me.XrLabel3.LockedInUserDesigner = True
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(422.9627!, 18.8334!)
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.StylePriority.UseTextAlignment = False
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Detail
        '
        Me.Detail.HeightF = 0.0!
        Me.Detail.Name = "Detail"
        Me.Detail.StylePriority.UseTextAlignment = False
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'FatoraNote
        '
        Me.FatoraNote.AllowNull = True
        Me.FatoraNote.Description = "fat_note"
        Me.FatoraNote.Name = "FatoraNote"
        Me.FatoraNote.Visible = False
        '
        'LblTreeMelsavel
        '
        Me.LblTreeMelsavel.AllowNull = True
        Me.LblTreeMelsavel.Description = "lbl_melsavel"
        Me.LblTreeMelsavel.Name = "LblTreeMelsavel"
        Me.LblTreeMelsavel.Visible = False
        '
        'UserName
        '
        Me.UserName.AllowNull = True
        Me.UserName.Description = "hh:mm:ss"
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        '
        'Adress
        '
        Me.Adress.AllowNull = True
        Me.Adress.Description = "Adress"
        Me.Adress.Name = "Adress"
        Me.Adress.Visible = False
        '
        'FatoraPCs
        '
        Me.FatoraPCs.AllowNull = True
        Me.FatoraPCs.Description = "FatoraPCs"
        Me.FatoraPCs.Name = "FatoraPCs"
        Me.FatoraPCs.Visible = False
        '
        'XrLabel21
        '
        Me.XrLabel21.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel21.LocationFloat = New DevExpress.Utils.PointFloat(4.374598!, 113.5345!)
        Me.XrLabel21.Multiline = True
        Me.XrLabel21.Name = "XrLabel21"
        Me.XrLabel21.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel21.SizeF = New System.Drawing.SizeF(111.1693!, 22.0486!)
        Me.XrLabel21.StylePriority.UseFont = False
        Me.XrLabel21.StylePriority.UseTextAlignment = False
        Me.XrLabel21.Text = "الـمـبـلغ بـالحروف :"
        Me.XrLabel21.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel20
        '
        Me.XrLabel20.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?CharTotal")})
        Me.XrLabel20.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(119.5441!, 113.5345!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(651.8676!, 22.0486!)
        Me.XrLabel20.StylePriority.UseBackColor = False
        Me.XrLabel20.StylePriority.UseFont = False
        Me.XrLabel20.StylePriority.UseTextAlignment = False
        Me.XrLabel20.Text = "XrLabel20"
        Me.XrLabel20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabelNo, Me.XrLabel10, Me.XrLabel1, Me.Logo, Me.XrLabel4, Me.XrLabel15, Me.XrLabel16, Me.XrLabel17, Me.XrLabel11})
        Me.ReportHeader.HeightF = 142.9584!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrLabelNo
        '
        Me.XrLabelNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الرقم الآلي: ' + [EsalID]   + '   ' + 'رقم القيد: ' + [QaidID]")})
        Me.XrLabelNo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelNo.LocationFloat = New DevExpress.Utils.PointFloat(526.4968!, 107.7501!)
        Me.XrLabelNo.Multiline = True
        Me.XrLabelNo.Name = "XrLabelNo"
        Me.XrLabelNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelNo.SizeF = New System.Drawing.SizeF(250.5032!, 35.20831!)
        Me.XrLabelNo.StylePriority.UseFont = False
        Me.XrLabelNo.StylePriority.UseTextAlignment = False
        Me.XrLabelNo.Text = "XrLabel7"
        Me.XrLabelNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel10
        '
        Me.XrLabel10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress")})
        Me.XrLabel10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(4.37455!, 70.33332!)
        Me.XrLabel10.Multiline = True
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(751.933!, 27.12505!)
        Me.XrLabel10.StylePriority.UseFont = False
        Me.XrLabel10.StylePriority.UseTextAlignment = False
        Me.XrLabel10.Text = "XrLabel10"
        Me.XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel1
        '
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(4.290991!, 42.58332!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(751.933!, 23.74999!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Logo
        '
        Me.Logo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[Logo]")})
        Me.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(4.374598!, 0.0!)
        Me.Logo.Name = "Logo"
        Me.Logo.SizeF = New System.Drawing.SizeF(770.0372!, 97.4584!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel4
        '
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(4.20731!, 0.0!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(751.933!, 37.58334!)
        Me.XrLabel4.StylePriority.UseFont = False
        Me.XrLabel4.StylePriority.UseTextAlignment = False
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel15
        '
        Me.XrLabel15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2")})
        Me.XrLabel15.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(30.55162!, 0.0!)
        Me.XrLabel15.Multiline = True
        Me.XrLabel15.Name = "XrLabel15"
        Me.XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel15.SizeF = New System.Drawing.SizeF(746.2814!, 37.58334!)
        Me.XrLabel15.StylePriority.UseFont = False
        Me.XrLabel15.StylePriority.UseTextAlignment = False
        Me.XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel16
        '
        Me.XrLabel16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2")})
        Me.XrLabel16.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(30.63516!, 42.58332!)
        Me.XrLabel16.Multiline = True
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(746.2815!, 23.74999!)
        Me.XrLabel16.StylePriority.UseFont = False
        Me.XrLabel16.StylePriority.UseTextAlignment = False
        Me.XrLabel16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel17
        '
        Me.XrLabel17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2")})
        Me.XrLabel17.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(30.71873!, 70.33332!)
        Me.XrLabel17.Multiline = True
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(746.2814!, 27.12505!)
        Me.XrLabel17.StylePriority.UseFont = False
        Me.XrLabel17.StylePriority.UseTextAlignment = False
        Me.XrLabel17.Text = "XrLabel10"
        Me.XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel11
        '
        Me.XrLabel11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitel + ' رقــم: '  + [DocumentNo] ")})
        Me.XrLabel11.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel11.LocationFloat = New DevExpress.Utils.PointFloat(4.290817!, 107.7501!)
        Me.XrLabel11.Multiline = True
        Me.XrLabel11.Name = "XrLabel11"
        Me.XrLabel11.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel11.SizeF = New System.Drawing.SizeF(522.2059!, 35.20831!)
        Me.XrLabel11.StylePriority.UseBackColor = False
        Me.XrLabel11.StylePriority.UseFont = False
        Me.XrLabel11.StylePriority.UseTextAlignment = False
        Me.XrLabel11.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Note
        '
        Me.Note.AllowNull = True
        Me.Note.Description = "Note"
        Me.Note.Name = "Note"
        Me.Note.Visible = False
        '
        'ReportTitel
        '
        Me.ReportTitel.AllowNull = True
        Me.ReportTitel.Description = "ReportTitel"
        Me.ReportTitel.Name = "ReportTitel"
        Me.ReportTitel.Visible = False
        '
        'XrLabel9
        '
        Me.XrLabel9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SaveTime]")})
        Me.XrLabel9.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(682.2143!, 50.49973!)
        Me.XrLabel9.Multiline = True
        Me.XrLabel9.Name = "XrLabel9"
        Me.XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel9.SizeF = New System.Drawing.SizeF(92.19746!, 23.95828!)
        Me.XrLabel9.StylePriority.UseFont = False
        Me.XrLabel9.Text = "XrLabel7"
        '
        'XrHesabInfo
        '
        Me.XrHesabInfo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrHesabInfo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TreeName ")})
        Me.XrHesabInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrHesabInfo.LocationFloat = New DevExpress.Utils.PointFloat(119.544!, 18.33331!)
        Me.XrHesabInfo.Multiline = True
        Me.XrHesabInfo.Name = "XrHesabInfo"
        Me.XrHesabInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrHesabInfo.SizeF = New System.Drawing.SizeF(653.6594!, 23.95832!)
        Me.XrHesabInfo.StylePriority.UseBackColor = False
        Me.XrHesabInfo.StylePriority.UseFont = False
        Me.XrHesabInfo.StylePriority.UseTextAlignment = False
        Me.XrHesabInfo.Text = "XrLabel5"
        Me.XrHesabInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel7
        '
        Me.XrLabel7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocumentDate]")})
        Me.XrLabel7.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(512.1816!, 50.49977!)
        Me.XrLabel7.Multiline = True
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(170.0327!, 23.95829!)
        Me.XrLabel7.StylePriority.UseFont = False
        Me.XrLabel7.StylePriority.UseTextAlignment = False
        Me.XrLabel7.Text = "XrLabel7"
        Me.XrLabel7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel7.TextFormatString = "{0:dddd, dd/MM/yyyy}"
        '
        'XrLabel18
        '
        Me.XrLabel18.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel18.LocationFloat = New DevExpress.Utils.PointFloat(4.374598!, 50.49973!)
        Me.XrLabel18.Multiline = True
        Me.XrLabel18.Name = "XrLabel18"
        Me.XrLabel18.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel18.SizeF = New System.Drawing.SizeF(111.1693!, 23.95829!)
        Me.XrLabel18.StylePriority.UseBackColor = False
        Me.XrLabel18.StylePriority.UseFont = False
        Me.XrLabel18.StylePriority.UseTextAlignment = False
        Me.XrLabel18.Text = "الحسـاب المقابـل :"
        Me.XrLabel18.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel19
        '
        Me.XrLabel19.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel19.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TreeName2")})
        Me.XrLabel19.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel19.LocationFloat = New DevExpress.Utils.PointFloat(119.5442!, 50.49976!)
        Me.XrLabel19.Multiline = True
        Me.XrLabel19.Name = "XrLabel19"
        Me.XrLabel19.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel19.SizeF = New System.Drawing.SizeF(371.804!, 23.95829!)
        Me.XrLabel19.StylePriority.UseBackColor = False
        Me.XrLabel19.StylePriority.UseFont = False
        Me.XrLabel19.StylePriority.UseTextAlignment = False
        Me.XrLabel19.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLine2
        '
        Me.XrLine2.LineStyle = DevExpress.Drawing.DXDashStyle.DashDot
        Me.XrLine2.LineWidth = 0.5!
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(6.461143E-05!, 1.999982!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(774.4116!, 16.33333!)
        '
        'XrLabel13
        '
        Me.XrLabel13.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(4.374598!, 184.7081!)
        Me.XrLabel13.Multiline = True
        Me.XrLabel13.Name = "XrLabel13"
        Me.XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel13.SizeF = New System.Drawing.SizeF(111.1693!, 23.9583!)
        Me.XrLabel13.StylePriority.UseFont = False
        Me.XrLabel13.StylePriority.UseTextAlignment = False
        Me.XrLabel13.Text = "الـبــــيــــــــــــــــــــــــان :"
        Me.XrLabel13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel14
        '
        Me.XrLabel14.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EsalNote]")})
        Me.XrLabel14.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(119.5442!, 184.7081!)
        Me.XrLabel14.Multiline = True
        Me.XrLabel14.Name = "XrLabel14"
        Me.XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel14.SizeF = New System.Drawing.SizeF(371.804!, 79.6667!)
        Me.XrLabel14.StylePriority.UseBackColor = False
        Me.XrLabel14.StylePriority.UseFont = False
        Me.XrLabel14.StylePriority.UseTextAlignment = False
        Me.XrLabel14.Text = "XrLabel20"
        Me.XrLabel14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'XrAlkhasm
        '
        Me.XrAlkhasm.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrAlkhasm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrEsalAlkhasm]")})
        Me.XrAlkhasm.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrAlkhasm.LocationFloat = New DevExpress.Utils.PointFloat(363.7382!, 82.49983!)
        Me.XrAlkhasm.Multiline = True
        Me.XrAlkhasm.Name = "XrAlkhasm"
        Me.XrAlkhasm.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrAlkhasm.SizeF = New System.Drawing.SizeF(127.61!, 23.95831!)
        Me.XrAlkhasm.StylePriority.UseBackColor = False
        Me.XrAlkhasm.StylePriority.UseFont = False
        Me.XrAlkhasm.StylePriority.UseTextAlignment = False
        Me.XrAlkhasm.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrAlkhasm.TextFormatString = "{0:N3}"
        '
        'XrLabelAlkhasm
        '
        Me.XrLabelAlkhasm.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabelAlkhasm.LocationFloat = New DevExpress.Utils.PointFloat(277.1892!, 82.49982!)
        Me.XrLabelAlkhasm.Multiline = True
        Me.XrLabelAlkhasm.Name = "XrLabelAlkhasm"
        Me.XrLabelAlkhasm.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelAlkhasm.SizeF = New System.Drawing.SizeF(86.54898!, 23.95831!)
        Me.XrLabelAlkhasm.StylePriority.UseBackColor = False
        Me.XrLabelAlkhasm.StylePriority.UseFont = False
        Me.XrLabelAlkhasm.StylePriority.UseTextAlignment = False
        Me.XrLabelAlkhasm.Text = "قيمة الخصـم :"
        Me.XrLabelAlkhasm.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel5
        '
        Me.XrLabel5.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(4.374598!, 82.49982!)
        Me.XrLabel5.Multiline = True
        Me.XrLabel5.Name = "XrLabel5"
        Me.XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel5.SizeF = New System.Drawing.SizeF(111.1693!, 23.95831!)
        Me.XrLabel5.StylePriority.UseBackColor = False
        Me.XrLabel5.StylePriority.UseFont = False
        Me.XrLabel5.StylePriority.UseTextAlignment = False
        Me.XrLabel5.Text = "قيـمـة الإيــصــــــال :"
        Me.XrLabel5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrEsalAlQema
        '
        Me.XrEsalAlQema.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrEsalAlQema.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrEsalAlQema]")})
        Me.XrEsalAlQema.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrEsalAlQema.LocationFloat = New DevExpress.Utils.PointFloat(119.5442!, 82.49983!)
        Me.XrEsalAlQema.Multiline = True
        Me.XrEsalAlQema.Name = "XrEsalAlQema"
        Me.XrEsalAlQema.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrEsalAlQema.SizeF = New System.Drawing.SizeF(145.1451!, 23.95831!)
        Me.XrEsalAlQema.StylePriority.UseBackColor = False
        Me.XrEsalAlQema.StylePriority.UseFont = False
        Me.XrEsalAlQema.StylePriority.UseTextAlignment = False
        Me.XrEsalAlQema.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrEsalAlQema.TextFormatString = "{0:N3}"
        '
        'Adress_2
        '
        Me.Adress_2.AllowNull = True
        Me.Adress_2.Description = "Adress_2"
        Me.Adress_2.Name = "Adress_2"
        Me.Adress_2.Visible = False
        '
        'FatoraSubTitel
        '
        Me.FatoraSubTitel.AllowNull = True
        Me.FatoraSubTitel.Description = "FatoraSubTitel"
        Me.FatoraSubTitel.Name = "FatoraSubTitel"
        Me.FatoraSubTitel.Visible = False
        '
        'FatoraSubTitel_2
        '
        Me.FatoraSubTitel_2.AllowNull = True
        Me.FatoraSubTitel_2.Description = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Name = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Visible = False
        '
        'FatoraTitel
        '
        Me.FatoraTitel.AllowNull = True
        Me.FatoraTitel.Description = "FatoraTitel"
        Me.FatoraTitel.Name = "FatoraTitel"
        Me.FatoraTitel.Visible = False
        '
        'FatoraTitel_2
        '
        Me.FatoraTitel_2.AllowNull = True
        Me.FatoraTitel_2.Description = "FatoraTitel_2"
        Me.FatoraTitel_2.Name = "FatoraTitel_2"
        Me.FatoraTitel_2.Visible = False
        '
        'TreeName2
        '
        Me.TreeName2.AllowNull = True
        Me.TreeName2.Description = "TreeName2"
        Me.TreeName2.Name = "TreeName2"
        Me.TreeName2.Visible = False
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel24, Me.XrLabel23, Me.BarCode_label, Me.XrLblTreeMelsavel, Me.XrPageInfo2, Me.XrLabel22, Me.XrLabel37, Me.XrLabelUserSing, Me.UserSingImage, Me.XrHesabInfo, Me.XrLabel6, Me.XrLabel18, Me.XrLabel19, Me.XrLine2, Me.XrLabel3, Me.XrLabel9, Me.XrLabel7, Me.XrLabel13, Me.XrLabel14, Me.XrLabel21, Me.XrAlkhasm, Me.XrLabelAlkhasm, Me.XrLabel5, Me.XrEsalAlQema, Me.XrLabel20})
        Me.ReportFooter.HeightF = 344.5482!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrLabel24
        '
        Me.XrLabel24.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Sig")})
        Me.XrLabel24.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Underline)
        Me.XrLabel24.LocationFloat = New DevExpress.Utils.PointFloat(119.5439!, 264.3748!)
        Me.XrLabel24.Multiline = True
        Me.XrLabel24.Name = "XrLabel24"
        Me.XrLabel24.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel24.SizeF = New System.Drawing.SizeF(173.2837!, 38.62497!)
        Me.XrLabel24.StylePriority.UseFont = False
        Me.XrLabel24.StylePriority.UseTextAlignment = False
        Me.XrLabel24.Text = "اسم المستلم والتوقيع"
        Me.XrLabel24.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel23
        '
        Me.XrLabel23.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel23.LocationFloat = New DevExpress.Utils.PointFloat(4.20731!, 145.6659!)
        Me.XrLabel23.Multiline = True
        Me.XrLabel23.Name = "XrLabel23"
        Me.XrLabel23.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel23.SizeF = New System.Drawing.SizeF(111.1693!, 29.34029!)
        Me.XrLabel23.StylePriority.UseFont = False
        Me.XrLabel23.StylePriority.UseTextAlignment = False
        Me.XrLabel23.Text = "الــرصـــــــــــــــــــــــيد :"
        Me.XrLabel23.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'BarCode_label
        '
        Me.BarCode_label.AutoModule = True
        Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocumentType] + '-' + [FatoraID]")})
        Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!)
        Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(10.0!, 214.6665!)
        Me.BarCode_label.Name = "BarCode_label"
        Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.BarCode_label.ShowText = False
        Me.BarCode_label.SizeF = New System.Drawing.SizeF(106.337!, 80.33333!)
        Me.BarCode_label.StylePriority.UseFont = False
        Me.BarCode_label.StylePriority.UseTextAlignment = False
        Me.BarCode_label.Symbology = QrGsCode
        Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLblTreeMelsavel
        '
        Me.XrLblTreeMelsavel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?LblTreeMelsavel")})
        Me.XrLblTreeMelsavel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLblTreeMelsavel.LocationFloat = New DevExpress.Utils.PointFloat(119.5442!, 145.6659!)
        Me.XrLblTreeMelsavel.Multiline = True
        Me.XrLblTreeMelsavel.Name = "XrLblTreeMelsavel"
        Me.XrLblTreeMelsavel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLblTreeMelsavel.SizeF = New System.Drawing.SizeF(651.8675!, 29.34029!)
        Me.XrLblTreeMelsavel.StylePriority.UseFont = False
        Me.XrLblTreeMelsavel.StylePriority.UseTextAlignment = False
        Me.XrLblTreeMelsavel.Text = "XrLblTreeMelsavel"
        Me.XrLblTreeMelsavel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(661.2091!, 325.7148!)
        Me.XrPageInfo2.Name = "XrPageInfo2"
        Me.XrPageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo2.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.XrPageInfo2.SizeF = New System.Drawing.SizeF(113.2025!, 18.83335!)
        Me.XrPageInfo2.StylePriority.UseFont = False
        Me.XrPageInfo2.TextFormatString = "{0:HH:mm:ss dd-MM-yyyy}"
        '
        'XrLabel22
        '
        Me.XrLabel22.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(489.461!, 325.7144!)
        Me.XrLabel22.Multiline = True
        Me.XrLabel22.Name = "XrLabel22"
        Me.XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel22.SizeF = New System.Drawing.SizeF(79.18625!, 18.83338!)
        Me.XrLabel22.StylePriority.UseFont = False
        Me.XrLabel22.Text = "اسم المستخدم :"
        '
        'XrLabel37
        '
        Me.XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        Me.XrLabel37.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(568.647!, 325.7144!)
        Me.XrLabel37.Multiline = True
        Me.XrLabel37.Name = "XrLabel37"
        Me.XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel37.SizeF = New System.Drawing.SizeF(92.48508!, 18.83334!)
        Me.XrLabel37.StylePriority.UseFont = False
        Me.XrLabel37.StylePriority.UseTextAlignment = False
        Me.XrLabel37.Text = "XrLabel37"
        Me.XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabelUserSing
        '
        Me.XrLabelUserSing.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Underline)
        Me.XrLabelUserSing.LocationFloat = New DevExpress.Utils.PointFloat(607.9676!, 264.3748!)
        Me.XrLabelUserSing.Multiline = True
        Me.XrLabelUserSing.Name = "XrLabelUserSing"
        Me.XrLabelUserSing.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelUserSing.SizeF = New System.Drawing.SizeF(98.28372!, 38.62497!)
        Me.XrLabelUserSing.StylePriority.UseFont = False
        Me.XrLabelUserSing.StylePriority.UseTextAlignment = False
        Me.XrLabelUserSing.Text = "الـتـوقـيـع والـخـتـم "
        Me.XrLabelUserSing.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'UserSingImage
        '
        Me.UserSingImage.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[UserSingImage]")})
        Me.UserSingImage.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.UserSingImage.LocationFloat = New DevExpress.Utils.PointFloat(491.3482!, 192.7081!)
        Me.UserSingImage.Name = "UserSingImage"
        Me.UserSingImage.SizeF = New System.Drawing.SizeF(280.0635!, 123.1314!)
        Me.UserSingImage.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel6
        '
        Me.XrLabel6.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(4.374598!, 18.33331!)
        Me.XrLabel6.Multiline = True
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(111.1693!, 23.95832!)
        Me.XrLabel6.StylePriority.UseBackColor = False
        Me.XrLabel6.StylePriority.UseFont = False
        Me.XrLabel6.StylePriority.UseTextAlignment = False
        Me.XrLabel6.Text = "اســـم الحـســــــاب :"
        Me.XrLabel6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Sig
        '
        Me.Sig.AllowNull = True
        Me.Sig.Description = "Sig"
        Me.Sig.Name = "Sig"
        Me.Sig.Visible = False
        '
        'RptEsal
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.ReportFooter})
        Me.DataMember = "FatroaDT"
        Me.Margins = New DevExpress.Drawing.DXMargins(26.0!, 24.0!, 19.37501!, 10.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.TreeName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraTitel_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraSubTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraSubTitel_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.CharTotal, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraNote, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.LblTreeMelsavel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.UserName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraPCs, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Note, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ReportTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.TreeName, Me.FatoraTitel, Me.FatoraTitel_2, Me.FatoraSubTitel, Me.FatoraSubTitel_2, Me.CharTotal, Me.FatoraNote, Me.LblTreeMelsavel, Me.UserName, Me.Adress, Me.Adress_2, Me.FatoraPCs, Me.Note, Me.ReportTitel, Me.TreeName2, Me.Sig})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1, Me.XrControlStyle2, Me.XrControlStyle3})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents TreeName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrControlStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle2 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle3 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents CharTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents FatoraNote As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents LblTreeMelsavel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraPCs As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel21 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel20 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents Note As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel11 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrHesabInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrEsalAlQema As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrAlkhasm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelAlkhasm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel13 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel14 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents Adress_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel15 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel17 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel18 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel19 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TreeName2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrLabel6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelUserSing As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UserSingImage As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrPageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabel22 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel37 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLblTreeMelsavel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents XrLabel23 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel24 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Sig As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabelNo As DevExpress.XtraReports.UI.XRLabel
End Class
