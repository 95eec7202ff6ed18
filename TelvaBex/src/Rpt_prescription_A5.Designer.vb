#Region "Namespaces"
Imports DevExpress.Drawing
Imports DevExpress.Drawing.Printing
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Rpt_prescription_A5
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the XtraReport Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the DevExpress XtraReports Designer
    'It can be modified using the DevExpress XtraReports Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim code128Generator1 As DevExpress.XtraPrinting.BarCode.Code128Generator = New DevExpress.XtraPrinting.BarCode.Code128Generator()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.LblFacilityName = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblFacilitySubtitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblFacilityAddress = New DevExpress.XtraReports.UI.XRLabel()
        Me.PicLogo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.LblTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrBarCode1 = New DevExpress.XtraReports.UI.XRBarCode()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblVelratoBrand = New DevExpress.XtraReports.UI.XRLabel()
        Me.name1 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.name2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.address = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.HajezNo = New DevExpress.XtraReports.Parameters.Parameter()
        Me.age = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Prescription = New DevExpress.XtraReports.Parameters.Parameter()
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
        'LblFacilityName
        '
        Me.LblFacilityName.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?name1")})
        Me.LblFacilityName.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblFacilityName.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.LblFacilityName.Name = "LblFacilityName"
        Me.LblFacilityName.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblFacilityName.SizeF = New System.Drawing.SizeF(340.0!, 34.0!)
        Me.LblFacilityName.StylePriority.UseFont = False
        Me.LblFacilityName.StylePriority.UseTextAlignment = False
        Me.LblFacilityName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblFacilityName.WordWrap = False
        '
        'LblFacilitySubtitle
        '
        Me.LblFacilitySubtitle.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?name2")})
        Me.LblFacilitySubtitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblFacilitySubtitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 34.0!)
        Me.LblFacilitySubtitle.Name = "LblFacilitySubtitle"
        Me.LblFacilitySubtitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblFacilitySubtitle.SizeF = New System.Drawing.SizeF(340.0!, 22.0!)
        Me.LblFacilitySubtitle.StylePriority.UseFont = False
        Me.LblFacilitySubtitle.StylePriority.UseTextAlignment = False
        Me.LblFacilitySubtitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblFacilitySubtitle.WordWrap = False
        '
        'LblFacilityAddress
        '
        Me.LblFacilityAddress.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?address")})
        Me.LblFacilityAddress.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.LblFacilityAddress.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 56.0!)
        Me.LblFacilityAddress.Name = "LblFacilityAddress"
        Me.LblFacilityAddress.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblFacilityAddress.SizeF = New System.Drawing.SizeF(340.0!, 20.0!)
        Me.LblFacilityAddress.StylePriority.UseFont = False
        Me.LblFacilityAddress.StylePriority.UseTextAlignment = False
        Me.LblFacilityAddress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblFacilityAddress.WordWrap = False
        '
        'PicLogo
        '
        Me.PicLogo.LocationFloat = New DevExpress.Utils.PointFloat(363.0!, 0.0!)
        Me.PicLogo.Name = "PicLogo"
        Me.PicLogo.SizeF = New System.Drawing.SizeF(180.0!, 80.0!)
        Me.PicLogo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'LblTitle
        '
        Me.LblTitle.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.LblTitle.BorderWidth = 1.5!
        Me.LblTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 15.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 86.0!)
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100.0!)
        Me.LblTitle.SizeF = New System.Drawing.SizeF(363.0!, 40.0!)
        Me.LblTitle.StylePriority.UseBorders = False
        Me.LblTitle.StylePriority.UseBorderWidth = False
        Me.LblTitle.StylePriority.UseFont = False
        Me.LblTitle.StylePriority.UseTextAlignment = False
        Me.LblTitle.Text = "وصفة طبية  -  Prescription"
        Me.LblTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblTitle.WordWrap = False
        '
        'XrBarCode1
        '
        Me.XrBarCode1.AutoModule = True
        Me.XrBarCode1.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.XrBarCode1.BorderWidth = 1.5!
        Me.XrBarCode1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SickBarcode]")})
        Me.XrBarCode1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!)
        Me.XrBarCode1.LocationFloat = New DevExpress.Utils.PointFloat(363.0!, 86.0!)
        Me.XrBarCode1.Name = "XrBarCode1"
        Me.XrBarCode1.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 4, 0, 100.0!)
        Me.XrBarCode1.SizeF = New System.Drawing.SizeF(180.0!, 40.0!)
        Me.XrBarCode1.StylePriority.UseBorders = False
        Me.XrBarCode1.StylePriority.UseBorderWidth = False
        Me.XrBarCode1.StylePriority.UseFont = False
        Me.XrBarCode1.StylePriority.UseTextAlignment = False
        Me.XrBarCode1.Symbology = code128Generator1
        Me.XrBarCode1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblFacilityName, Me.LblFacilitySubtitle, Me.LblFacilityAddress, Me.PicLogo, Me.LblTitle, Me.XrBarCode1})
        Me.ReportHeader.Name = "ReportHeader"

        Me.BuildPrescriptionHeader()
        '
        'Detail
        '
        Me.Detail.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.Detail.Name = "Detail"
        Me.Detail.StylePriority.UseFont = False
        Me.BuildMedicationLine()
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"

        Me.BuildPrescriptionFooter()
        '
        'XrPageInfo1
        '
        Me.XrPageInfo1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 6.0!)
        Me.XrPageInfo1.Name = "XrPageInfo1"
        Me.XrPageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo1.SizeF = New System.Drawing.SizeF(60.0!, 18.0!)
        Me.XrPageInfo1.StylePriority.UseFont = False
        Me.XrPageInfo1.StylePriority.UseTextAlignment = False
        Me.XrPageInfo1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrPageInfo1.TextFormatString = "{0} / {1}"
        '
        'XrLabel22
        '
        Me.XrLabel22.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(190.0!, 6.0!)
        Me.XrLabel22.Name = "XrLabel22"
        Me.XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel22.SizeF = New System.Drawing.SizeF(70.0!, 18.0!)
        Me.XrLabel22.StylePriority.UseFont = False
        Me.XrLabel22.StylePriority.UseTextAlignment = False
        Me.XrLabel22.Text = "اسم المستخدم :"
        Me.XrLabel22.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel37
        '
        Me.XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        Me.XrLabel37.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(260.0!, 6.0!)
        Me.XrLabel37.Name = "XrLabel37"
        Me.XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel37.SizeF = New System.Drawing.SizeF(110.0!, 18.0!)
        Me.XrLabel37.StylePriority.UseFont = False
        Me.XrLabel37.StylePriority.UseTextAlignment = False
        Me.XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel37.WordWrap = False
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(423.0!, 6.0!)
        Me.XrPageInfo2.Name = "XrPageInfo2"
        Me.XrPageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo2.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.XrPageInfo2.SizeF = New System.Drawing.SizeF(120.0!, 18.0!)
        Me.XrPageInfo2.StylePriority.UseFont = False
        Me.XrPageInfo2.StylePriority.UseTextAlignment = False
        Me.XrPageInfo2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.XrPageInfo2.TextFormatString = "{0:yyyy-MM-dd  HH:mm}"
        '
        'LblVelratoBrand
        '
        Me.LblVelratoBrand.CanGrow = False
        Me.LblVelratoBrand.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.LblVelratoBrand.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 26.0!)
        Me.LblVelratoBrand.Name = "LblVelratoBrand"
        Me.LblVelratoBrand.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblVelratoBrand.SizeF = New System.Drawing.SizeF(543.0!, 16.0!)
        Me.LblVelratoBrand.StylePriority.UseFont = False
        Me.LblVelratoBrand.StylePriority.UseTextAlignment = False
        Me.LblVelratoBrand.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblVelratoBrand.WordWrap = False
        '
        'PageFooter
        '
        Me.PageFooter.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPageInfo1, Me.XrLabel22, Me.XrLabel37, Me.XrPageInfo2, Me.LblVelratoBrand})
        Me.PageFooter.Font = New DevExpress.Drawing.DXFont("Segoe UI", 7.0!)
        Me.PageFooter.HeightF = 44.0!
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.StylePriority.UseFont = False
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
        'Prescription
        '
        Me.Prescription.Description = "Prescription"
        Me.Prescription.Name = "Prescription"
        Me.Prescription.Visible = False
        '
        'Rpt_prescription_A5
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.ReportHeader, Me.Detail, Me.ReportFooter, Me.PageFooter, Me.BottomMargin})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.Landscape = False
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 827
        Me.PageWidth = 583
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
        Me.PaperName = "Custom"
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.name1, Me.name2, Me.address, Me.UserName, Me.HajezNo, Me.age, Me.Prescription})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.Version = "24.2"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents LblFacilityName As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblFacilitySubtitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblFacilityAddress As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PicLogo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents LblTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrBarCode1 As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrPageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabel22 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel37 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblVelratoBrand As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents name1 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents name2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents address As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents HajezNo As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents age As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Prescription As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TableMedications As XRTable
End Class
