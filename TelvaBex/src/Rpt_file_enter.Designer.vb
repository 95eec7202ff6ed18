Imports DevExpress

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Rpt_file_enter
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

    ' NOTE: The following procedure is required by the Report Designer
    ' It can be modified using the Report Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrLabel34 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrBarCode1 = New DevExpress.XtraReports.UI.XRBarCode()
        Me.XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle2 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle3 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.CharTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.albaqe = New DevExpress.XtraReports.Parameters.Parameter()
        Me.name1 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.name2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.address = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.PicLogo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel33 = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.HajezNo = New DevExpress.XtraReports.Parameters.Parameter()
        Me.age = New DevExpress.XtraReports.Parameters.Parameter()
        Me.EsalNote = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 20.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 20.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.BuildAdmissionDetail()
        Me.Detail.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.Detail.HeightF = 837.1625!
        Me.Detail.Name = "Detail"
        Me.Detail.StylePriority.UseFont = False
        Me.Detail.StylePriority.UseTextAlignment = False
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel34
        '
        Me.XrLabel34.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?name1")})
        Me.XrLabel34.Font = New DevExpress.Drawing.DXFont("Segoe UI", 28.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel34.LocationFloat = New DevExpress.Utils.PointFloat(11.46922!, 10.00001!)
        Me.XrLabel34.Multiline = True
        Me.XrLabel34.Name = "XrLabel34"
        Me.XrLabel34.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel34.SizeF = New System.Drawing.SizeF(533.978!, 47.92356!)
        Me.XrLabel34.StylePriority.UseFont = False
        Me.XrLabel34.StylePriority.UseTextAlignment = False
        Me.XrLabel34.Text = "XrLabel34"
        Me.XrLabel34.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrBarCode1
        '
        Me.XrBarCode1.AutoModule = True
        Me.XrBarCode1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SickBarcode]")})
        Me.XrBarCode1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!)
        Me.XrBarCode1.LocationFloat = New DevExpress.Utils.PointFloat(612.6951!, 187.0565!)
        Me.XrBarCode1.Name = "XrBarCode1"
        Me.XrBarCode1.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.XrBarCode1.SizeF = New System.Drawing.SizeF(158.8013!, 37.28175!)
        Me.XrBarCode1.StylePriority.UseFont = False
        Me.XrBarCode1.StylePriority.UseTextAlignment = False
        Me.XrBarCode1.Symbology = Code128Generator1
        Me.XrBarCode1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel13
        '
        Me.XrLabel13.Font = New DevExpress.Drawing.DXFont("Segoe UI", 28.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(246.7662!, 117.364!)
        Me.XrLabel13.Multiline = True
        Me.XrLabel13.Name = "XrLabel13"
        Me.XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel13.SizeF = New System.Drawing.SizeF(282.8681!, 106.9742!)
        Me.XrLabel13.StylePriority.UseFont = False
        Me.XrLabel13.StylePriority.UseTextAlignment = False
        Me.XrLabel13.Text = "مـلـف حـالة" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "PATIENT FILE"
        Me.XrLabel13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrControlStyle1
        '
        Me.XrControlStyle1.BackColor = System.Drawing.Color.Gainsboro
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
        Me.CharTotal.Description = "CharTotal"
        Me.CharTotal.Name = "CharTotal"
        Me.CharTotal.Visible = False
        '
        'albaqe
        '
        Me.albaqe.AllowNull = True
        Me.albaqe.Description = "albaqe"
        Me.albaqe.Name = "albaqe"
        Me.albaqe.Visible = False
        '
        'name1
        '
        Me.name1.AllowNull = True
        Me.name1.Description = "name1"
        Me.name1.Name = "name1"
        Me.name1.Visible = False
        '
        'name2
        '
        Me.name2.AllowNull = True
        Me.name2.Description = "name2"
        Me.name2.Name = "name2"
        Me.name2.Visible = False
        '
        'address
        '
        Me.address.AllowNull = True
        Me.address.Description = "address"
        Me.address.Name = "address"
        Me.address.Visible = False
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrBarCode1, Me.XrLabel13, Me.PicLogo, Me.XrLabel33, Me.XrLabel34})
        Me.ReportHeader.HeightF = 231.8382!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'PicLogo
        '
        Me.PicLogo.LocationFloat = New DevExpress.Utils.PointFloat(557.7805!, 0!)
        Me.PicLogo.Name = "PicLogo"
        Me.PicLogo.SizeF = New System.Drawing.SizeF(229.2194!, 142.7917!)
        Me.PicLogo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel33
        '
        Me.XrLabel33.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?address")})
        Me.XrLabel33.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel33.LocationFloat = New DevExpress.Utils.PointFloat(14.37824!, 57.92356!)
        Me.XrLabel33.Multiline = True
        Me.XrLabel33.Name = "XrLabel33"
        Me.XrLabel33.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel33.SizeF = New System.Drawing.SizeF(531.1523!, 27.16665!)
        Me.XrLabel33.StylePriority.UseFont = False
        Me.XrLabel33.StylePriority.UseTextAlignment = False
        Me.XrLabel33.Text = "XrLabel33"
        Me.XrLabel33.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPageInfo2, Me.XrLabel22, Me.XrLabel37, Me.XrPageInfo1})
        Me.PageFooter.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.PageFooter.HeightF = 37.4244!
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.StylePriority.UseFont = False
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(668.5708!, 10.0!)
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
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(496.8225!, 10.0!)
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
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(576.0089!, 10.0!)
        Me.XrLabel37.Multiline = True
        Me.XrLabel37.Name = "XrLabel37"
        Me.XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel37.SizeF = New System.Drawing.SizeF(92.48508!, 18.83334!)
        Me.XrLabel37.StylePriority.UseFont = False
        Me.XrLabel37.StylePriority.UseTextAlignment = False
        Me.XrLabel37.Text = "XrLabel37"
        Me.XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrPageInfo1
        '
        Me.XrPageInfo1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(352.087!, 10.0!)
        Me.XrPageInfo1.Name = "XrPageInfo1"
        Me.XrPageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo1.SizeF = New System.Drawing.SizeF(72.22659!, 18.83335!)
        Me.XrPageInfo1.StylePriority.UseFont = False
        Me.XrPageInfo1.TextFormatString = "{0} / {1}"
        '
        'UserName
        '
        Me.UserName.AllowNull = True
        Me.UserName.Description = "UserName"
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        '
        'HajezNo
        '
        Me.HajezNo.AllowNull = True
        Me.HajezNo.Description = "HajezNo"
        Me.HajezNo.Name = "HajezNo"
        Me.HajezNo.Visible = False
        '
        'age
        '
        Me.age.AllowNull = True
        Me.age.Description = "age"
        Me.age.Name = "age"
        Me.age.Visible = False
        '
        'EsalNote
        '
        Me.EsalNote.AllowNull = True
        Me.EsalNote.Description = "EsalNote"
        Me.EsalNote.Name = "EsalNote"
        Me.EsalNote.Visible = False
        '
        'Rpt_file_enter
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageFooter})
        Me.Margins = New DevExpress.Drawing.DXMargins(19.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.PaperName = "Custom"
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.CharTotal, Me.albaqe, Me.name1, Me.name2, Me.address, Me.UserName, Me.HajezNo, Me.age, Me.EsalNote})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1, Me.XrControlStyle2, Me.XrControlStyle3})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As XtraReports.UI.DetailBand
    Friend WithEvents XrControlStyle1 As XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle2 As XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle3 As XtraReports.UI.XRControlStyle
    Friend WithEvents XrLabel13 As XtraReports.UI.XRLabel
    Friend WithEvents CharTotal As XtraReports.Parameters.Parameter
    Friend WithEvents XrBarCode1 As XtraReports.UI.XRBarCode
    Friend WithEvents albaqe As XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel34 As XtraReports.UI.XRLabel
    Friend WithEvents name1 As XtraReports.Parameters.Parameter
    Friend WithEvents name2 As XtraReports.Parameters.Parameter
    Friend WithEvents address As XtraReports.Parameters.Parameter
    Friend WithEvents ReportHeader As XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageFooter As XtraReports.UI.PageFooterBand
    Friend WithEvents XrPageInfo2 As XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabel22 As XtraReports.UI.XRLabel
    Friend WithEvents XrLabel37 As XtraReports.UI.XRLabel
    Friend WithEvents XrPageInfo1 As XtraReports.UI.XRPageInfo
    Friend WithEvents UserName As XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel33 As XtraReports.UI.XRLabel
    Friend WithEvents HajezNo As XtraReports.Parameters.Parameter
    Friend WithEvents age As XtraReports.Parameters.Parameter
    Friend WithEvents PicLogo As XtraReports.UI.XRPictureBox
    Friend WithEvents EsalNote As XtraReports.Parameters.Parameter
End Class
