Imports System.ComponentModel
Imports DevExpress.XtraReports.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class RptEsalHajez
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Sub New()
        InitializeComponent()
    End Sub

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

    'NOTE: The following procedure is required by the Designer
    'It can be modified using the Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RptEsalHajez))
        Dim QRCodeGS1Generator3 As DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator = New DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.TreeName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle2 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle3 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.CharTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.FatoraNote = New DevExpress.XtraReports.Parameters.Parameter()
        Me.LblTreeMelsavel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraPCs = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelNo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel11 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Note = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrHesabInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel18 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel19 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrEsalAlQema = New DevExpress.XtraReports.UI.XRLabel()
        Me.Adress_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TreeName2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel24 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel47 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel48 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel45 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel46 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel44 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel42 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel43 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel28 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel39 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel40 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel41 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel21 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel25 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel38 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel33 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel34 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelCellDriver = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelDriver = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelNaqaba = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelCellNaqaba = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel29 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel30 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel26 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel27 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel23 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelUserSing = New DevExpress.XtraReports.UI.XRLabel()
        Me.UserSingImage = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Sig = New DevExpress.XtraReports.Parameters.Parameter()
        Me.WelvezoAlsefa = New DevExpress.XtraReports.Parameters.Parameter()
        Me.WelvezoHajezType = New DevExpress.XtraReports.Parameters.Parameter()
        Me.WelvezoNaqlCityName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PrintCaption = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PrintRepeater = New DevExpress.XtraReports.Parameters.Parameter()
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
        'Detail
        '
        Me.Detail.Expanded = False
        Me.Detail.HeightF = 0!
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
        'XrLabel20
        '
        Me.XrLabel20.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?CharTotal")})
        Me.XrLabel20.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(205.5539!, 105.2986!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(321.6964!, 23.95831!)
        Me.XrLabel20.StylePriority.UseBackColor = False
        Me.XrLabel20.StylePriority.UseFont = False
        Me.XrLabel20.StylePriority.UseTextAlignment = False
        Me.XrLabel20.Text = "XrLabel20"
        Me.XrLabel20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel10, Me.XrLabel9, Me.XrLabel7, Me.XrLabelNo, Me.XrLabel1, Me.Logo, Me.XrLabel4, Me.XrLabel15, Me.XrLabel16, Me.XrLabel11})
        Me.ReportHeader.HeightF = 138.5834!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrLabel10
        '
        Me.XrLabel10.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?PrintCaption")})
        Me.XrLabel10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(251.0016!, 66.33333!)
        Me.XrLabel10.Multiline = True
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(260.8391!, 37.04179!)
        Me.XrLabel10.StylePriority.UseBackColor = False
        Me.XrLabel10.StylePriority.UseFont = False
        Me.XrLabel10.StylePriority.UseTextAlignment = False
        Me.XrLabel10.Text = "الـخـزيـــنـة"
        Me.XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel9
        '
        Me.XrLabel9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SaveTime]")})
        Me.XrLabel9.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(726.6808!, 116.8126!)
        Me.XrLabel9.Multiline = True
        Me.XrLabel9.Name = "XrLabel9"
        Me.XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel9.SizeF = New System.Drawing.SizeF(50.15203!, 17.39579!)
        Me.XrLabel9.StylePriority.UseFont = False
        Me.XrLabel9.StylePriority.UseTextAlignment = False
        Me.XrLabel9.Text = "XrLabel7"
        Me.XrLabel9.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel7
        '
        Me.XrLabel7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocumentDate]")})
        Me.XrLabel7.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(625.1122!, 116.8126!)
        Me.XrLabel7.Multiline = True
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(101.5686!, 17.39579!)
        Me.XrLabel7.StylePriority.UseFont = False
        Me.XrLabel7.StylePriority.UseTextAlignment = False
        Me.XrLabel7.Text = "XrLabel7"
        Me.XrLabel7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabel7.TextFormatString = "{0:dddd, dd/MM/yyyy}"
        '
        'XrLabelNo
        '
        Me.XrLabelNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الرقم الآلي: ' + [EsalID]   + '   ' + 'رقم القيد: ' + [QaidID]")})
        Me.XrLabelNo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelNo.LocationFloat = New DevExpress.Utils.PointFloat(625.1122!, 99.41678!)
        Me.XrLabelNo.Multiline = True
        Me.XrLabelNo.Name = "XrLabelNo"
        Me.XrLabelNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelNo.SizeF = New System.Drawing.SizeF(151.8879!, 17.39582!)
        Me.XrLabelNo.StylePriority.UseFont = False
        Me.XrLabelNo.StylePriority.UseTextAlignment = False
        Me.XrLabelNo.Text = "XrLabel7"
        Me.XrLabelNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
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
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(4.374574!, 0!)
        Me.Logo.Name = "Logo"
        Me.Logo.SizeF = New System.Drawing.SizeF(770.0372!, 66.33333!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel4
        '
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(4.20731!, 0!)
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
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(30.55162!, 0!)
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
        'XrLabel11
        '
        Me.XrLabel11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitel + ' رقــم: '  + [DocumentNo] ")})
        Me.XrLabel11.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel11.LocationFloat = New DevExpress.Utils.PointFloat(4.290833!, 103.3751!)
        Me.XrLabel11.Multiline = True
        Me.XrLabel11.Name = "XrLabel11"
        Me.XrLabel11.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel11.SizeF = New System.Drawing.SizeF(507.5499!, 35.20831!)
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
        'XrHesabInfo
        '
        Me.XrHesabInfo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrHesabInfo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TreeName ")})
        Me.XrHesabInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrHesabInfo.LocationFloat = New DevExpress.Utils.PointFloat(97.57861!, 18.33331!)
        Me.XrHesabInfo.Multiline = True
        Me.XrHesabInfo.Name = "XrHesabInfo"
        Me.XrHesabInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrHesabInfo.SizeF = New System.Drawing.SizeF(303.4187!, 23.9583!)
        Me.XrHesabInfo.StylePriority.UseBackColor = False
        Me.XrHesabInfo.StylePriority.UseFont = False
        Me.XrHesabInfo.StylePriority.UseTextAlignment = False
        Me.XrHesabInfo.Text = "XrLabel5"
        Me.XrHesabInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel18
        '
        Me.XrLabel18.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel18.LocationFloat = New DevExpress.Utils.PointFloat(4.374573!, 134.2569!)
        Me.XrLabel18.Multiline = True
        Me.XrLabel18.Name = "XrLabel18"
        Me.XrLabel18.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel18.SizeF = New System.Drawing.SizeF(91.20404!, 23.9583!)
        Me.XrLabel18.StylePriority.UseBackColor = False
        Me.XrLabel18.StylePriority.UseFont = False
        Me.XrLabel18.StylePriority.UseTextAlignment = False
        Me.XrLabel18.Text = "لـــصـــالـــــــــــح :"
        Me.XrLabel18.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel19
        '
        Me.XrLabel19.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel19.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TreeName2")})
        Me.XrLabel19.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel19.LocationFloat = New DevExpress.Utils.PointFloat(97.57874!, 134.2568!)
        Me.XrLabel19.Multiline = True
        Me.XrLabel19.Name = "XrLabel19"
        Me.XrLabel19.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel19.SizeF = New System.Drawing.SizeF(429.6716!, 23.95829!)
        Me.XrLabel19.StylePriority.UseBackColor = False
        Me.XrLabel19.StylePriority.UseFont = False
        Me.XrLabel19.StylePriority.UseTextAlignment = False
        Me.XrLabel19.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLine2
        '
        Me.XrLine2.LineStyle = DevExpress.Drawing.DXDashStyle.DashDot
        Me.XrLine2.LineWidth = 0.5!
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(0.00006461143!, 1.999982!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(774.4116!, 16.33333!)
        '
        'XrLabel14
        '
        Me.XrLabel14.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EsalNote]")})
        Me.XrLabel14.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(97.57874!, 163.2153!)
        Me.XrLabel14.Multiline = True
        Me.XrLabel14.Name = "XrLabel14"
        Me.XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel14.SizeF = New System.Drawing.SizeF(429.6716!, 23.9583!)
        Me.XrLabel14.StylePriority.UseBackColor = False
        Me.XrLabel14.StylePriority.UseFont = False
        Me.XrLabel14.StylePriority.UseTextAlignment = False
        Me.XrLabel14.Text = "XrLabel20"
        Me.XrLabel14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel5
        '
        Me.XrLabel5.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(4.374573!, 105.2986!)
        Me.XrLabel5.Multiline = True
        Me.XrLabel5.Name = "XrLabel5"
        Me.XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel5.SizeF = New System.Drawing.SizeF(91.20404!, 23.9583!)
        Me.XrLabel5.StylePriority.UseBackColor = False
        Me.XrLabel5.StylePriority.UseFont = False
        Me.XrLabel5.StylePriority.UseTextAlignment = False
        Me.XrLabel5.Text = "قيمة الإيصـال :"
        Me.XrLabel5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrEsalAlQema
        '
        Me.XrEsalAlQema.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrEsalAlQema.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EsalAlQema]")})
        Me.XrEsalAlQema.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrEsalAlQema.LocationFloat = New DevExpress.Utils.PointFloat(97.57874!, 105.2986!)
        Me.XrEsalAlQema.Multiline = True
        Me.XrEsalAlQema.Name = "XrEsalAlQema"
        Me.XrEsalAlQema.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrEsalAlQema.SizeF = New System.Drawing.SizeF(107.9752!, 23.9583!)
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
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel17, Me.XrLabel24, Me.XrLabel47, Me.XrLabel48, Me.XrLabel45, Me.XrLabel46, Me.XrLabel44, Me.XrLabel42, Me.XrLabel43, Me.XrLabel28, Me.XrLabel39, Me.XrLabel40, Me.XrLabel41, Me.XrLabel13, Me.XrLabel21, Me.XrLabel25, Me.XrLabel38, Me.XrLabel8, Me.XrLabel33, Me.XrLabel34, Me.XrLabelCellDriver, Me.XrLabelDriver, Me.XrLabelNaqaba, Me.XrLabelCellNaqaba, Me.XrLabel29, Me.XrLabel30, Me.XrLabel26, Me.XrLabel27, Me.XrLabel12, Me.XrLabel23, Me.XrLabel2, Me.BarCode_label, Me.XrPageInfo2, Me.XrLabel22, Me.XrLabel37, Me.XrLabelUserSing, Me.UserSingImage, Me.XrHesabInfo, Me.XrLabel6, Me.XrLabel18, Me.XrLabel19, Me.XrLine2, Me.XrLabel3, Me.XrLabel14, Me.XrLabel5, Me.XrEsalAlQema, Me.XrLabel20})
        Me.ReportFooter.Font = New DevExpress.Drawing.DXFont("Times New Roman", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.ReportFooter.HeightF = 371.6076!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.StylePriority.UseFont = False
        '
        'XrLabel17
        '
        Me.XrLabel17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?PrintRepeater")})
        Me.XrLabel17.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, CType((DevExpress.Drawing.DXFontStyle.Bold Or DevExpress.Drawing.DXFontStyle.Underline), DevExpress.Drawing.DXFontStyle))
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(574.1293!, 300.7738!)
        Me.XrLabel17.Multiline = True
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(200.2471!, 38.62497!)
        Me.XrLabel17.StylePriority.UseFont = False
        Me.XrLabel17.StylePriority.UseForeColor = False
        Me.XrLabel17.StylePriority.UseTextAlignment = False
        Me.XrLabel17.Text = "الـخـزيـــنـة"
        Me.XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel24
        '
        Me.XrLabel24.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel24.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 257.8333!)
        Me.XrLabel24.Multiline = True
        Me.XrLabel24.Name = "XrLabel24"
        Me.XrLabel24.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel24.SizeF = New System.Drawing.SizeF(290.23!, 90.94049!)
        Me.XrLabel24.StylePriority.UseBackColor = False
        Me.XrLabel24.StylePriority.UseFont = False
        Me.XrLabel24.StylePriority.UseTextAlignment = False
        Me.XrLabel24.Text = resources.GetString("XrLabel24.Text")
        Me.XrLabel24.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel47
        '
        Me.XrLabel47.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel47.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel47.LocationFloat = New DevExpress.Utils.PointFloat(594.3505!, 219.1319!)
        Me.XrLabel47.Multiline = True
        Me.XrLabel47.Name = "XrLabel47"
        Me.XrLabel47.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel47.SizeF = New System.Drawing.SizeF(52.54201!, 31.39876!)
        Me.XrLabel47.StylePriority.UseBackColor = False
        Me.XrLabel47.StylePriority.UseFont = False
        Me.XrLabel47.StylePriority.UseTextAlignment = False
        Me.XrLabel47.Text = "التوقيع :"
        Me.XrLabel47.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel48
        '
        Me.XrLabel48.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel48.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel48.LocationFloat = New DevExpress.Utils.PointFloat(646.8925!, 219.1319!)
        Me.XrLabel48.Multiline = True
        Me.XrLabel48.Name = "XrLabel48"
        Me.XrLabel48.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel48.SizeF = New System.Drawing.SizeF(127.4839!, 31.39876!)
        Me.XrLabel48.StylePriority.UseBackColor = False
        Me.XrLabel48.StylePriority.UseFont = False
        Me.XrLabel48.StylePriority.UseTextAlignment = False
        Me.XrLabel48.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel45
        '
        Me.XrLabel45.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel45.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel45.LocationFloat = New DevExpress.Utils.PointFloat(481.45!, 219.1319!)
        Me.XrLabel45.Multiline = True
        Me.XrLabel45.Name = "XrLabel45"
        Me.XrLabel45.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel45.SizeF = New System.Drawing.SizeF(112.9006!, 31.39876!)
        Me.XrLabel45.StylePriority.UseBackColor = False
        Me.XrLabel45.StylePriority.UseFont = False
        Me.XrLabel45.StylePriority.UseTextAlignment = False
        Me.XrLabel45.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel46
        '
        Me.XrLabel46.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel46.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel46.LocationFloat = New DevExpress.Utils.PointFloat(402.1782!, 219.1319!)
        Me.XrLabel46.Multiline = True
        Me.XrLabel46.Name = "XrLabel46"
        Me.XrLabel46.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel46.SizeF = New System.Drawing.SizeF(79.27185!, 31.39876!)
        Me.XrLabel46.StylePriority.UseBackColor = False
        Me.XrLabel46.StylePriority.UseFont = False
        Me.XrLabel46.StylePriority.UseTextAlignment = False
        Me.XrLabel46.Text = "رقم الهوية :"
        Me.XrLabel46.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel44
        '
        Me.XrLabel44.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel44.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel44.LocationFloat = New DevExpress.Utils.PointFloat(97.57843!, 219.1319!)
        Me.XrLabel44.Multiline = True
        Me.XrLabel44.Name = "XrLabel44"
        Me.XrLabel44.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel44.SizeF = New System.Drawing.SizeF(48.49567!, 31.39876!)
        Me.XrLabel44.StylePriority.UseBackColor = False
        Me.XrLabel44.StylePriority.UseFont = False
        Me.XrLabel44.StylePriority.UseTextAlignment = False
        Me.XrLabel44.Text = "الاسم :"
        Me.XrLabel44.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel42
        '
        Me.XrLabel42.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel42.LocationFloat = New DevExpress.Utils.PointFloat(271.6852!, 47.29163!)
        Me.XrLabel42.Multiline = True
        Me.XrLabel42.Name = "XrLabel42"
        Me.XrLabel42.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel42.SizeF = New System.Drawing.SizeF(91.20404!, 23.9583!)
        Me.XrLabel42.StylePriority.UseBackColor = False
        Me.XrLabel42.StylePriority.UseFont = False
        Me.XrLabel42.StylePriority.UseTextAlignment = False
        Me.XrLabel42.Text = "رقم الـهاتف-2 :"
        Me.XrLabel42.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel43
        '
        Me.XrLabel43.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TreeMobile2]")})
        Me.XrLabel43.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel43.LocationFloat = New DevExpress.Utils.PointFloat(364.8895!, 47.29164!)
        Me.XrLabel43.Multiline = True
        Me.XrLabel43.Name = "XrLabel43"
        Me.XrLabel43.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel43.SizeF = New System.Drawing.SizeF(162.3611!, 23.9583!)
        Me.XrLabel43.StylePriority.UseBackColor = False
        Me.XrLabel43.StylePriority.UseFont = False
        Me.XrLabel43.StylePriority.UseTextAlignment = False
        Me.XrLabel43.Text = "XrLabel20"
        Me.XrLabel43.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel28
        '
        Me.XrLabel28.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TreeMobile1]")})
        Me.XrLabel28.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel28.LocationFloat = New DevExpress.Utils.PointFloat(97.57874!, 47.29163!)
        Me.XrLabel28.Multiline = True
        Me.XrLabel28.Name = "XrLabel28"
        Me.XrLabel28.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel28.SizeF = New System.Drawing.SizeF(162.3611!, 23.9583!)
        Me.XrLabel28.StylePriority.UseBackColor = False
        Me.XrLabel28.StylePriority.UseFont = False
        Me.XrLabel28.StylePriority.UseTextAlignment = False
        Me.XrLabel28.Text = "XrLabel20"
        Me.XrLabel28.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel39
        '
        Me.XrLabel39.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel39.LocationFloat = New DevExpress.Utils.PointFloat(4.374634!, 47.29163!)
        Me.XrLabel39.Multiline = True
        Me.XrLabel39.Name = "XrLabel39"
        Me.XrLabel39.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel39.SizeF = New System.Drawing.SizeF(91.20404!, 23.9583!)
        Me.XrLabel39.StylePriority.UseBackColor = False
        Me.XrLabel39.StylePriority.UseFont = False
        Me.XrLabel39.StylePriority.UseTextAlignment = False
        Me.XrLabel39.Text = "رقم الـهاتف-1 :"
        Me.XrLabel39.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel40
        '
        Me.XrLabel40.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel40.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel40.LocationFloat = New DevExpress.Utils.PointFloat(146.0741!, 219.1319!)
        Me.XrLabel40.Multiline = True
        Me.XrLabel40.Name = "XrLabel40"
        Me.XrLabel40.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel40.SizeF = New System.Drawing.SizeF(256.1041!, 31.39876!)
        Me.XrLabel40.StylePriority.UseBackColor = False
        Me.XrLabel40.StylePriority.UseFont = False
        Me.XrLabel40.StylePriority.UseTextAlignment = False
        Me.XrLabel40.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel41
        '
        Me.XrLabel41.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel41.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel41.LocationFloat = New DevExpress.Utils.PointFloat(4.374634!, 219.1319!)
        Me.XrLabel41.Multiline = True
        Me.XrLabel41.Name = "XrLabel41"
        Me.XrLabel41.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel41.SizeF = New System.Drawing.SizeF(93.20386!, 31.39876!)
        Me.XrLabel41.StylePriority.UseBackColor = False
        Me.XrLabel41.StylePriority.UseFont = False
        Me.XrLabel41.StylePriority.UseTextAlignment = False
        Me.XrLabel41.Text = "جـهـة الاستـلام"
        Me.XrLabel41.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel13
        '
        Me.XrLabel13.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel13.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WelvezoFactory]")})
        Me.XrLabel13.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(364.4539!, 192.1736!)
        Me.XrLabel13.Multiline = True
        Me.XrLabel13.Name = "XrLabel13"
        Me.XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel13.SizeF = New System.Drawing.SizeF(162.7966!, 23.95827!)
        Me.XrLabel13.StylePriority.UseBackColor = False
        Me.XrLabel13.StylePriority.UseBorders = False
        Me.XrLabel13.StylePriority.UseFont = False
        Me.XrLabel13.StylePriority.UseTextAlignment = False
        Me.XrLabel13.Text = "XrLabel20"
        Me.XrLabel13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel21
        '
        Me.XrLabel21.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel21.LocationFloat = New DevExpress.Utils.PointFloat(290.6515!, 192.1736!)
        Me.XrLabel21.Multiline = True
        Me.XrLabel21.Name = "XrLabel21"
        Me.XrLabel21.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel21.SizeF = New System.Drawing.SizeF(73.80234!, 23.95827!)
        Me.XrLabel21.StylePriority.UseBackColor = False
        Me.XrLabel21.StylePriority.UseBorders = False
        Me.XrLabel21.StylePriority.UseFont = False
        Me.XrLabel21.StylePriority.UseTextAlignment = False
        Me.XrLabel21.Text = "اسم المصنع :"
        Me.XrLabel21.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel25
        '
        Me.XrLabel25.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel25.LocationFloat = New DevExpress.Utils.PointFloat(4.374634!, 192.1736!)
        Me.XrLabel25.Multiline = True
        Me.XrLabel25.Name = "XrLabel25"
        Me.XrLabel25.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel25.SizeF = New System.Drawing.SizeF(91.20404!, 23.9583!)
        Me.XrLabel25.StylePriority.UseBackColor = False
        Me.XrLabel25.StylePriority.UseFont = False
        Me.XrLabel25.StylePriority.UseTextAlignment = False
        Me.XrLabel25.Text = "رقم الفاتورة :"
        Me.XrLabel25.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel38
        '
        Me.XrLabel38.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WelvezoFatoraNo]")})
        Me.XrLabel38.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel38.LocationFloat = New DevExpress.Utils.PointFloat(97.57874!, 192.1736!)
        Me.XrLabel38.Multiline = True
        Me.XrLabel38.Name = "XrLabel38"
        Me.XrLabel38.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel38.SizeF = New System.Drawing.SizeF(152.9665!, 23.9583!)
        Me.XrLabel38.StylePriority.UseBackColor = False
        Me.XrLabel38.StylePriority.UseFont = False
        Me.XrLabel38.StylePriority.UseTextAlignment = False
        Me.XrLabel38.Text = "XrLabel20"
        Me.XrLabel38.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel8
        '
        Me.XrLabel8.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel8.LocationFloat = New DevExpress.Utils.PointFloat(4.374634!, 163.2153!)
        Me.XrLabel8.Multiline = True
        Me.XrLabel8.Name = "XrLabel8"
        Me.XrLabel8.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel8.SizeF = New System.Drawing.SizeF(91.20404!, 23.9583!)
        Me.XrLabel8.StylePriority.UseBackColor = False
        Me.XrLabel8.StylePriority.UseFont = False
        Me.XrLabel8.StylePriority.UseTextAlignment = False
        Me.XrLabel8.Text = "وذلك عــــــــــن :"
        Me.XrLabel8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel33
        '
        Me.XrLabel33.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel33.LocationFloat = New DevExpress.Utils.PointFloat(578.1891!, 76.29508!)
        Me.XrLabel33.Multiline = True
        Me.XrLabel33.Name = "XrLabel33"
        Me.XrLabel33.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel33.SizeF = New System.Drawing.SizeF(104.358!, 23.9583!)
        Me.XrLabel33.StylePriority.UseBackColor = False
        Me.XrLabel33.StylePriority.UseBorders = False
        Me.XrLabel33.StylePriority.UseFont = False
        Me.XrLabel33.StylePriority.UseTextAlignment = False
        Me.XrLabel33.Text = "عـــوائـــد البلديــــة :"
        Me.XrLabel33.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel34
        '
        Me.XrLabel34.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel34.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BaladyQema]")})
        Me.XrLabel34.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrLabel34.LocationFloat = New DevExpress.Utils.PointFloat(682.5471!, 76.29508!)
        Me.XrLabel34.Multiline = True
        Me.XrLabel34.Name = "XrLabel34"
        Me.XrLabel34.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel34.SizeF = New System.Drawing.SizeF(91.82934!, 23.95829!)
        Me.XrLabel34.StylePriority.UseBackColor = False
        Me.XrLabel34.StylePriority.UseBorders = False
        Me.XrLabel34.StylePriority.UseFont = False
        Me.XrLabel34.StylePriority.UseTextAlignment = False
        Me.XrLabel34.Text = "XrLabel20"
        Me.XrLabel34.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabelCellDriver
        '
        Me.XrLabelCellDriver.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabelCellDriver.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DriverQema]")})
        Me.XrLabelCellDriver.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrLabelCellDriver.LocationFloat = New DevExpress.Utils.PointFloat(682.5471!, 105.2534!)
        Me.XrLabelCellDriver.Multiline = True
        Me.XrLabelCellDriver.Name = "XrLabelCellDriver"
        Me.XrLabelCellDriver.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelCellDriver.SizeF = New System.Drawing.SizeF(91.82934!, 23.9583!)
        Me.XrLabelCellDriver.StylePriority.UseBackColor = False
        Me.XrLabelCellDriver.StylePriority.UseBorders = False
        Me.XrLabelCellDriver.StylePriority.UseFont = False
        Me.XrLabelCellDriver.StylePriority.UseTextAlignment = False
        Me.XrLabelCellDriver.Text = "XrLabel20"
        Me.XrLabelCellDriver.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabelDriver
        '
        Me.XrLabelDriver.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelDriver.LocationFloat = New DevExpress.Utils.PointFloat(578.1891!, 105.2535!)
        Me.XrLabelDriver.Multiline = True
        Me.XrLabelDriver.Name = "XrLabelDriver"
        Me.XrLabelDriver.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelDriver.SizeF = New System.Drawing.SizeF(104.358!, 23.95831!)
        Me.XrLabelDriver.StylePriority.UseBackColor = False
        Me.XrLabelDriver.StylePriority.UseBorders = False
        Me.XrLabelDriver.StylePriority.UseFont = False
        Me.XrLabelDriver.StylePriority.UseTextAlignment = False
        Me.XrLabelDriver.Text = "مستحقات السائق :"
        Me.XrLabelDriver.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelNaqaba
        '
        Me.XrLabelNaqaba.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelNaqaba.LocationFloat = New DevExpress.Utils.PointFloat(578.1891!, 47.29166!)
        Me.XrLabelNaqaba.Multiline = True
        Me.XrLabelNaqaba.Name = "XrLabelNaqaba"
        Me.XrLabelNaqaba.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelNaqaba.SizeF = New System.Drawing.SizeF(104.358!, 23.9583!)
        Me.XrLabelNaqaba.StylePriority.UseBackColor = False
        Me.XrLabelNaqaba.StylePriority.UseBorders = False
        Me.XrLabelNaqaba.StylePriority.UseFont = False
        Me.XrLabelNaqaba.StylePriority.UseTextAlignment = False
        Me.XrLabelNaqaba.Text = "خـدمـــات النقابـــة :"
        Me.XrLabelNaqaba.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelCellNaqaba
        '
        Me.XrLabelCellNaqaba.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabelCellNaqaba.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NaqabaQema]")})
        Me.XrLabelCellNaqaba.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrLabelCellNaqaba.LocationFloat = New DevExpress.Utils.PointFloat(682.5471!, 47.29166!)
        Me.XrLabelCellNaqaba.Multiline = True
        Me.XrLabelCellNaqaba.Name = "XrLabelCellNaqaba"
        Me.XrLabelCellNaqaba.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelCellNaqaba.SizeF = New System.Drawing.SizeF(91.82934!, 23.9583!)
        Me.XrLabelCellNaqaba.StylePriority.UseBackColor = False
        Me.XrLabelCellNaqaba.StylePriority.UseBorders = False
        Me.XrLabelCellNaqaba.StylePriority.UseFont = False
        Me.XrLabelCellNaqaba.StylePriority.UseTextAlignment = False
        Me.XrLabelCellNaqaba.Text = "XrLabel20"
        Me.XrLabelCellNaqaba.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel29
        '
        Me.XrLabel29.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel29.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WelvezoNaqlQema]")})
        Me.XrLabel29.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrLabel29.LocationFloat = New DevExpress.Utils.PointFloat(682.5471!, 18.33328!)
        Me.XrLabel29.Multiline = True
        Me.XrLabel29.Name = "XrLabel29"
        Me.XrLabel29.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel29.SizeF = New System.Drawing.SizeF(91.82934!, 23.9583!)
        Me.XrLabel29.StylePriority.UseBackColor = False
        Me.XrLabel29.StylePriority.UseBorders = False
        Me.XrLabel29.StylePriority.UseFont = False
        Me.XrLabel29.StylePriority.UseTextAlignment = False
        Me.XrLabel29.Text = "XrLabel20"
        Me.XrLabel29.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel30
        '
        Me.XrLabel30.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel30.LocationFloat = New DevExpress.Utils.PointFloat(578.1891!, 18.33331!)
        Me.XrLabel30.Multiline = True
        Me.XrLabel30.Name = "XrLabel30"
        Me.XrLabel30.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel30.SizeF = New System.Drawing.SizeF(104.358!, 23.9583!)
        Me.XrLabel30.StylePriority.UseBackColor = False
        Me.XrLabel30.StylePriority.UseBorders = False
        Me.XrLabel30.StylePriority.UseFont = False
        Me.XrLabel30.StylePriority.UseTextAlignment = False
        Me.XrLabel30.Text = "قــيـمــة النقــــــــــل :"
        Me.XrLabel30.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel26
        '
        Me.XrLabel26.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?WelvezoHajezType")})
        Me.XrLabel26.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel26.LocationFloat = New DevExpress.Utils.PointFloat(403.9973!, 76.29509!)
        Me.XrLabel26.Multiline = True
        Me.XrLabel26.Name = "XrLabel26"
        Me.XrLabel26.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel26.SizeF = New System.Drawing.SizeF(123.2531!, 23.9583!)
        Me.XrLabel26.StylePriority.UseBackColor = False
        Me.XrLabel26.StylePriority.UseFont = False
        Me.XrLabel26.StylePriority.UseTextAlignment = False
        Me.XrLabel26.Text = "XrLabel20"
        Me.XrLabel26.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel27
        '
        Me.XrLabel27.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel27.LocationFloat = New DevExpress.Utils.PointFloat(331.8148!, 76.29512!)
        Me.XrLabel27.Multiline = True
        Me.XrLabel27.Name = "XrLabel27"
        Me.XrLabel27.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel27.SizeF = New System.Drawing.SizeF(69.1825!, 23.9583!)
        Me.XrLabel27.StylePriority.UseBackColor = False
        Me.XrLabel27.StylePriority.UseFont = False
        Me.XrLabel27.StylePriority.UseTextAlignment = False
        Me.XrLabel27.Text = "نوع الحجز :"
        Me.XrLabel27.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel12
        '
        Me.XrLabel12.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel12.LocationFloat = New DevExpress.Utils.PointFloat(4.374573!, 76.29512!)
        Me.XrLabel12.Multiline = True
        Me.XrLabel12.Name = "XrLabel12"
        Me.XrLabel12.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel12.SizeF = New System.Drawing.SizeF(91.20404!, 23.9583!)
        Me.XrLabel12.StylePriority.UseBackColor = False
        Me.XrLabel12.StylePriority.UseFont = False
        Me.XrLabel12.StylePriority.UseTextAlignment = False
        Me.XrLabel12.Text = "الجهة/ المدينة :"
        Me.XrLabel12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel23
        '
        Me.XrLabel23.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?WelvezoNaqlCityName")})
        Me.XrLabel23.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel23.LocationFloat = New DevExpress.Utils.PointFloat(97.57874!, 76.29512!)
        Me.XrLabel23.Multiline = True
        Me.XrLabel23.Name = "XrLabel23"
        Me.XrLabel23.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel23.SizeF = New System.Drawing.SizeF(234.2361!, 23.9583!)
        Me.XrLabel23.StylePriority.UseBackColor = False
        Me.XrLabel23.StylePriority.UseFont = False
        Me.XrLabel23.StylePriority.UseTextAlignment = False
        Me.XrLabel23.Text = "XrLabel20"
        Me.XrLabel23.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel2
        '
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?WelvezoAlsefa")})
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(403.9973!, 18.33331!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(123.253!, 23.9583!)
        Me.XrLabel2.StylePriority.UseBackColor = False
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.StylePriority.UseTextAlignment = False
        Me.XrLabel2.Text = "XrLabel20"
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'BarCode_label
        '
        Me.BarCode_label.AutoModule = True
        Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocumentType] + '-' + [FatoraID]")})
        Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!)
        Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(670.4959!, 135.7985!)
        Me.BarCode_label.Name = "BarCode_label"
        Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.BarCode_label.ShowText = False
        Me.BarCode_label.SizeF = New System.Drawing.SizeF(106.337!, 80.33333!)
        Me.BarCode_label.StylePriority.UseFont = False
        Me.BarCode_label.StylePriority.UseTextAlignment = False
        Me.BarCode_label.Symbology = QRCodeGS1Generator3
        Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(661.2091!, 352.7743!)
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
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(489.461!, 352.7738!)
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
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(568.647!, 352.7738!)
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
        Me.XrLabelUserSing.LocationFloat = New DevExpress.Utils.PointFloat(364.4539!, 300.7738!)
        Me.XrLabelUserSing.Multiline = True
        Me.XrLabelUserSing.Name = "XrLabelUserSing"
        Me.XrLabelUserSing.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelUserSing.SizeF = New System.Drawing.SizeF(98.28372!, 38.62497!)
        Me.XrLabelUserSing.StylePriority.UseFont = False
        Me.XrLabelUserSing.StylePriority.UseTextAlignment = False
        Me.XrLabelUserSing.Text = "الـخـزيـــنـة"
        Me.XrLabelUserSing.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'UserSingImage
        '
        Me.UserSingImage.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[UserSingImage]")})
        Me.UserSingImage.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.UserSingImage.LocationFloat = New DevExpress.Utils.PointFloat(290.6514!, 237.364!)
        Me.UserSingImage.Name = "UserSingImage"
        Me.UserSingImage.SizeF = New System.Drawing.SizeF(283.4779!, 111.4098!)
        Me.UserSingImage.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel6
        '
        Me.XrLabel6.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(4.374573!, 18.33331!)
        Me.XrLabel6.Multiline = True
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(91.20404!, 23.9583!)
        Me.XrLabel6.StylePriority.UseBackColor = False
        Me.XrLabel6.StylePriority.UseFont = False
        Me.XrLabel6.StylePriority.UseTextAlignment = False
        Me.XrLabel6.Text = "اسـم الحـسـاب :"
        Me.XrLabel6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel3
        '
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(6.103516E-05!, 352.774!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(422.9627!, 18.8334!)
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.StylePriority.UseTextAlignment = False
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel3.Text = CStr(TelvaBexModule.SystemTypeText2)
        Me.XrLabel3.LockedInUserDesigner = True
        '
        'Sig
        '
        Me.Sig.AllowNull = True
        Me.Sig.Description = "Sig"
        Me.Sig.Name = "Sig"
        Me.Sig.Visible = False
        '
        'WelvezoAlsefa
        '
        Me.WelvezoAlsefa.AllowNull = True
        Me.WelvezoAlsefa.Description = "WelvezoAlsefa"
        Me.WelvezoAlsefa.Name = "WelvezoAlsefa"
        Me.WelvezoAlsefa.Visible = False
        '
        'WelvezoHajezType
        '
        Me.WelvezoHajezType.AllowNull = True
        Me.WelvezoHajezType.Description = "WelvezoHajezType"
        Me.WelvezoHajezType.Name = "WelvezoHajezType"
        Me.WelvezoHajezType.Visible = False
        '
        'WelvezoNaqlCityName
        '
        Me.WelvezoNaqlCityName.AllowNull = True
        Me.WelvezoNaqlCityName.Description = "WelvezoNaqlCityName"
        Me.WelvezoNaqlCityName.Name = "WelvezoNaqlCityName"
        Me.WelvezoNaqlCityName.Visible = False
        '
        'PrintCaption
        '
        Me.PrintCaption.AllowNull = True
        Me.PrintCaption.Description = "PrintCaption"
        Me.PrintCaption.Name = "PrintCaption"
        Me.PrintCaption.Visible = False
        '
        'PrintRepeater
        '
        Me.PrintRepeater.AllowNull = True
        Me.PrintRepeater.Description = "PrintRepeater"
        Me.PrintRepeater.Name = "PrintRepeater"
        Me.PrintRepeater.Visible = False
        '
        'RptEsalHajez
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.ReportFooter})
        Me.DataMember = "FatroaDT"
        Me.Margins = New DevExpress.Drawing.DXMargins(26.0!, 24.0!, 19.37501!, 10.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.TreeName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraTitel_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraSubTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraSubTitel_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.CharTotal, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraNote, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.LblTreeMelsavel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.UserName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraPCs, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Note, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ReportTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.TreeName2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Sig, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.WelvezoAlsefa, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.WelvezoHajezType, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.WelvezoNaqlCityName, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.TreeName, Me.FatoraTitel, Me.FatoraTitel_2, Me.FatoraSubTitel, Me.FatoraSubTitel_2, Me.CharTotal, Me.FatoraNote, Me.LblTreeMelsavel, Me.UserName, Me.Adress, Me.Adress_2, Me.FatoraPCs, Me.Note, Me.ReportTitel, Me.TreeName2, Me.Sig, Me.WelvezoAlsefa, Me.WelvezoHajezType, Me.WelvezoNaqlCityName, Me.PrintCaption, Me.PrintRepeater})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1, Me.XrControlStyle2, Me.XrControlStyle3})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As TopMarginBand
    Friend WithEvents BottomMargin As BottomMarginBand
    Friend WithEvents TreeName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrControlStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle2 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle3 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents CharTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Detail As DetailBand
    Friend WithEvents FatoraNote As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents LblTreeMelsavel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraPCs As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel20 As XRLabel
    Friend WithEvents ReportHeader As ReportHeaderBand
    Friend WithEvents Note As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ReportTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel11 As XRLabel
    Friend WithEvents XrLabel9 As XRLabel
    Friend WithEvents XrHesabInfo As XRLabel
    Friend WithEvents XrLabel7 As XRLabel
    Friend WithEvents XrEsalAlQema As XRLabel
    Friend WithEvents XrLabel5 As XRLabel
    Friend WithEvents XrLabel14 As XRLabel
    Friend WithEvents XrLine2 As XRLine
    Friend WithEvents Adress_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel1 As XRLabel
    Friend WithEvents XrLabel4 As XRLabel
    Friend WithEvents XrLabel15 As XRLabel
    Friend WithEvents XrLabel16 As XRLabel
    Friend WithEvents XrLabel18 As XRLabel
    Friend WithEvents XrLabel19 As XRLabel
    Friend WithEvents TreeName2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ReportFooter As ReportFooterBand
    Friend WithEvents XrLabel6 As XRLabel
    Friend WithEvents XrLabelUserSing As XRLabel
    Friend WithEvents UserSingImage As XRPictureBox
    Friend WithEvents BarCode_label As XRBarCode
    Friend WithEvents Sig As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabelNo As XRLabel
    Friend WithEvents XrLabel2 As XRLabel
    Friend WithEvents XrLabel12 As XRLabel
    Friend WithEvents XrLabel23 As XRLabel
    Friend WithEvents XrLabel26 As XRLabel
    Friend WithEvents XrLabel27 As XRLabel
    Friend WithEvents XrLabel33 As XRLabel
    Friend WithEvents XrLabel34 As XRLabel
    Friend WithEvents XrLabelCellDriver As XRLabel
    Friend WithEvents XrLabelDriver As XRLabel
    Friend WithEvents XrLabelNaqaba As XRLabel
    Friend WithEvents XrLabelCellNaqaba As XRLabel
    Friend WithEvents XrLabel29 As XRLabel
    Friend WithEvents XrLabel30 As XRLabel
    Friend WithEvents XrLabel8 As XRLabel
    Friend WithEvents XrLabel25 As XRLabel
    Friend WithEvents XrLabel38 As XRLabel
    Friend WithEvents XrLabel13 As XRLabel
    Friend WithEvents XrLabel21 As XRLabel
    Friend WithEvents WelvezoAlsefa As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents WelvezoHajezType As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents WelvezoNaqlCityName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel40 As XRLabel
    Friend WithEvents XrLabel41 As XRLabel
    Friend WithEvents XrPageInfo2 As XRPageInfo
    Friend WithEvents XrLabel22 As XRLabel
    Friend WithEvents XrLabel37 As XRLabel
    Friend WithEvents XrLabel3 As XRLabel
    Friend WithEvents XrLabel42 As XRLabel
    Friend WithEvents XrLabel43 As XRLabel
    Friend WithEvents XrLabel28 As XRLabel
    Friend WithEvents XrLabel39 As XRLabel
    Friend WithEvents XrLabel45 As XRLabel
    Friend WithEvents XrLabel46 As XRLabel
    Friend WithEvents XrLabel44 As XRLabel
    Friend WithEvents XrLabel47 As XRLabel
    Friend WithEvents XrLabel48 As XRLabel
    Friend WithEvents XrLabel24 As XRLabel
    Friend WithEvents XrLabel10 As XRLabel
    Friend WithEvents Logo As XRPictureBox
    Friend WithEvents PrintCaption As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel17 As XRLabel
    Friend WithEvents PrintRepeater As DevExpress.XtraReports.Parameters.Parameter
End Class
