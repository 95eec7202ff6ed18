<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class RptFatoraGrid
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the XtraReport designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the XtraReport designer
    'It can be modified using the XtraReport designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim QRCodeGS1Generator1 As DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator = New DevExpress.XtraPrinting.BarCode.QRCodeGS1Generator()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.TreeName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle2 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle3 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.CharTotal = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.FatoraNote = New DevExpress.XtraReports.Parameters.Parameter()
        Me.LblTreeMelsavel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraPCs = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrNote = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrAlkhasm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFatoraAlsafy = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFatoraTotal = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel21 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelAlsafy = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelAlkhasm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrLabelNo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelTitel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrHesabInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelEntajInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrPictureBox1 = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTable3 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrLblTreeMelsavel = New DevExpress.XtraReports.UI.XRLabel()
        Me.UserSingImage = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        Me.XrLabelUserSing = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Note = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TreeInfo = New DevExpress.XtraReports.Parameters.Parameter()
        Me.StoreInfo = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraType = New DevExpress.XtraReports.Parameters.Parameter()
        Me.DocumentSing = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel3, Me.XrLabel37, Me.XrLabel22, Me.XrPageInfo2, Me.XrPageInfo1})
        Me.PageFooter.HeightF = 37.91014!
        Me.PageFooter.Name = "PageFooter"
        '
        'XrLabel3
        '
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(2.541687!, 10.00029!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(413.3892!, 18.83338!)
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.StylePriority.UseTextAlignment = False
        Me.XrLabel3.Text = CStr(TelvaBexModule.SystemTypeText2)
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel3.LockedInUserDesigner = True
        '
        'XrLabel37
        '
        Me.XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        Me.XrLabel37.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(571.2355!, 10.00002!)
        Me.XrLabel37.Multiline = True
        Me.XrLabel37.Name = "XrLabel37"
        Me.XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel37.SizeF = New System.Drawing.SizeF(92.48508!, 18.83334!)
        Me.XrLabel37.StylePriority.UseFont = False
        Me.XrLabel37.StylePriority.UseTextAlignment = False
        Me.XrLabel37.Text = "XrLabel37"
        Me.XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel22
        '
        Me.XrLabel22.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(492.0493!, 10.0!)
        Me.XrLabel22.Multiline = True
        Me.XrLabel22.Name = "XrLabel22"
        Me.XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel22.SizeF = New System.Drawing.SizeF(79.18625!, 18.83338!)
        Me.XrLabel22.StylePriority.UseFont = False
        Me.XrLabel22.Text = "اسم المستخدم :"
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(663.7975!, 10.00034!)
        Me.XrPageInfo2.Name = "XrPageInfo2"
        Me.XrPageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo2.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.XrPageInfo2.SizeF = New System.Drawing.SizeF(113.2025!, 18.83335!)
        Me.XrPageInfo2.StylePriority.UseFont = False
        Me.XrPageInfo2.TextFormatString = "{0:HH:mm:ss dd-MM-yyyy}"
        '
        'XrPageInfo1
        '
        Me.XrPageInfo1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(415.9309!, 10.00002!)
        Me.XrPageInfo1.Name = "XrPageInfo1"
        Me.XrPageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo1.SizeF = New System.Drawing.SizeF(72.22659!, 18.83335!)
        Me.XrPageInfo1.StylePriority.UseFont = False
        Me.XrPageInfo1.TextFormatString = "{0} / {1}"
        '
        'Detail
        '
        Me.Detail.HeightF = 15.70816!
        Me.Detail.Name = "Detail"
        Me.Detail.StylePriority.UseTextAlignment = False
        Me.Detail.Tag = "DETAIL_FULL"
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'FatoraNote
        '
        Me.FatoraNote.AllowNull = True
        Me.FatoraNote.Description = "FatoraNote"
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
        'XrNote
        '
        Me.XrNote.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraNote")})
        Me.XrNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrNote.LocationFloat = New DevExpress.Utils.PointFloat(5.5631E-05!, 93.21184!)
        Me.XrNote.Multiline = True
        Me.XrNote.Name = "XrNote"
        Me.XrNote.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrNote.SizeF = New System.Drawing.SizeF(787.0!, 25.00002!)
        Me.XrNote.StylePriority.UseFont = False
        Me.XrNote.StylePriority.UseTextAlignment = False
        Me.XrNote.Text = "XrLabel17"
        Me.XrNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrAlkhasm
        '
        Me.XrAlkhasm.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.XrAlkhasm.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrAlkhasm.BorderWidth = 1.0!
        Me.XrAlkhasm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrFatoraAlkhasm]")})
        Me.XrAlkhasm.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrAlkhasm.LocationFloat = New DevExpress.Utils.PointFloat(681.2162!, 25.0!)
        Me.XrAlkhasm.Multiline = True
        Me.XrAlkhasm.Name = "XrAlkhasm"
        Me.XrAlkhasm.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrAlkhasm.SizeF = New System.Drawing.SizeF(103.0294!, 25.0!)
        Me.XrAlkhasm.StylePriority.UseBackColor = False
        Me.XrAlkhasm.StylePriority.UseBorderColor = False
        Me.XrAlkhasm.StylePriority.UseBorders = False
        Me.XrAlkhasm.StylePriority.UseBorderWidth = False
        Me.XrAlkhasm.StylePriority.UseFont = False
        Me.XrAlkhasm.StylePriority.UseTextAlignment = False
        Me.XrAlkhasm.Text = "XrLabel2"
        Me.XrAlkhasm.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrAlkhasm.TextFormatString = "{0:N3}"
        '
        'XrFatoraAlsafy
        '
        Me.XrFatoraAlsafy.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.XrFatoraAlsafy.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrFatoraAlsafy.BorderWidth = 1.0!
        Me.XrFatoraAlsafy.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrFatoraAlsafy]")})
        Me.XrFatoraAlsafy.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFatoraAlsafy.LocationFloat = New DevExpress.Utils.PointFloat(681.2991!, 50.0!)
        Me.XrFatoraAlsafy.Multiline = True
        Me.XrFatoraAlsafy.Name = "XrFatoraAlsafy"
        Me.XrFatoraAlsafy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFatoraAlsafy.SizeF = New System.Drawing.SizeF(103.0294!, 25.0!)
        Me.XrFatoraAlsafy.StylePriority.UseBackColor = False
        Me.XrFatoraAlsafy.StylePriority.UseBorderColor = False
        Me.XrFatoraAlsafy.StylePriority.UseBorders = False
        Me.XrFatoraAlsafy.StylePriority.UseBorderWidth = False
        Me.XrFatoraAlsafy.StylePriority.UseFont = False
        Me.XrFatoraAlsafy.StylePriority.UseTextAlignment = False
        Me.XrFatoraAlsafy.Text = "XrLabel3"
        Me.XrFatoraAlsafy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrFatoraAlsafy.TextFormatString = "{0:N3}"
        '
        'XrFatoraTotal
        '
        Me.XrFatoraTotal.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.XrFatoraTotal.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrFatoraTotal.BorderWidth = 1.0!
        Me.XrFatoraTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrFatoraTotal]")})
        Me.XrFatoraTotal.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFatoraTotal.LocationFloat = New DevExpress.Utils.PointFloat(681.2159!, 0.0!)
        Me.XrFatoraTotal.Multiline = True
        Me.XrFatoraTotal.Name = "XrFatoraTotal"
        Me.XrFatoraTotal.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFatoraTotal.SizeF = New System.Drawing.SizeF(103.0295!, 25.0!)
        Me.XrFatoraTotal.StylePriority.UseBackColor = False
        Me.XrFatoraTotal.StylePriority.UseBorderColor = False
        Me.XrFatoraTotal.StylePriority.UseBorders = False
        Me.XrFatoraTotal.StylePriority.UseBorderWidth = False
        Me.XrFatoraTotal.StylePriority.UseFont = False
        Me.XrFatoraTotal.StylePriority.UseTextAlignment = False
        Me.XrFatoraTotal.Text = "XrLabel1"
        Me.XrFatoraTotal.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrFatoraTotal.TextFormatString = "{0:N3}"
        '
        'XrLabel21
        '
        Me.XrLabel21.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel21.LocationFloat = New DevExpress.Utils.PointFloat(4.124207!, 0.0001273155!)
        Me.XrLabel21.Multiline = True
        Me.XrLabel21.Name = "XrLabel21"
        Me.XrLabel21.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel21.SizeF = New System.Drawing.SizeF(101.7992!, 25.0!)
        Me.XrLabel21.StylePriority.UseFont = False
        Me.XrLabel21.Text = "القيمة بالحروف :"
        '
        'XrLabel20
        '
        Me.XrLabel20.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?CharTotal")})
        Me.XrLabel20.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(105.9235!, 0.0001273155!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(501.8757!, 25.0!)
        Me.XrLabel20.StylePriority.UseFont = False
        Me.XrLabel20.StylePriority.UseTextAlignment = False
        Me.XrLabel20.Text = "XrLabel20"
        Me.XrLabel20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel14
        '
        Me.XrLabel14.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabel14.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrLabel14.BorderWidth = 1.0!
        Me.XrLabel14.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(607.7994!, 0.0001220703!)
        Me.XrLabel14.Multiline = True
        Me.XrLabel14.Name = "XrLabel14"
        Me.XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel14.SizeF = New System.Drawing.SizeF(71.3335!, 25.0!)
        Me.XrLabel14.StylePriority.UseBackColor = False
        Me.XrLabel14.StylePriority.UseBorderColor = False
        Me.XrLabel14.StylePriority.UseBorders = False
        Me.XrLabel14.StylePriority.UseBorderWidth = False
        Me.XrLabel14.StylePriority.UseFont = False
        Me.XrLabel14.StylePriority.UseTextAlignment = False
        Me.XrLabel14.Text = "الإجـمـالـي :"
        Me.XrLabel14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelAlsafy
        '
        Me.XrLabelAlsafy.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabelAlsafy.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrLabelAlsafy.BorderWidth = 1.0!
        Me.XrLabelAlsafy.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelAlsafy.LocationFloat = New DevExpress.Utils.PointFloat(607.7994!, 49.99976!)
        Me.XrLabelAlsafy.Multiline = True
        Me.XrLabelAlsafy.Name = "XrLabelAlsafy"
        Me.XrLabelAlsafy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelAlsafy.SizeF = New System.Drawing.SizeF(71.3335!, 24.99999!)
        Me.XrLabelAlsafy.StylePriority.UseBackColor = False
        Me.XrLabelAlsafy.StylePriority.UseBorderColor = False
        Me.XrLabelAlsafy.StylePriority.UseBorders = False
        Me.XrLabelAlsafy.StylePriority.UseBorderWidth = False
        Me.XrLabelAlsafy.StylePriority.UseFont = False
        Me.XrLabelAlsafy.StylePriority.UseTextAlignment = False
        Me.XrLabelAlsafy.Text = "الـصـافـي :"
        Me.XrLabelAlsafy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelAlkhasm
        '
        Me.XrLabelAlkhasm.BorderColor = System.Drawing.Color.WhiteSmoke
        Me.XrLabelAlkhasm.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrLabelAlkhasm.BorderWidth = 1.0!
        Me.XrLabelAlkhasm.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelAlkhasm.LocationFloat = New DevExpress.Utils.PointFloat(607.7994!, 25.0!)
        Me.XrLabelAlkhasm.Multiline = True
        Me.XrLabelAlkhasm.Name = "XrLabelAlkhasm"
        Me.XrLabelAlkhasm.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelAlkhasm.SizeF = New System.Drawing.SizeF(71.3335!, 25.0!)
        Me.XrLabelAlkhasm.StylePriority.UseBackColor = False
        Me.XrLabelAlkhasm.StylePriority.UseBorderColor = False
        Me.XrLabelAlkhasm.StylePriority.UseBorders = False
        Me.XrLabelAlkhasm.StylePriority.UseBorderWidth = False
        Me.XrLabelAlkhasm.StylePriority.UseFont = False
        Me.XrLabelAlkhasm.StylePriority.UseTextAlignment = False
        Me.XrLabelAlkhasm.Text = "الـخـصـم :"
        Me.XrLabelAlkhasm.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLine1
        '
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(9.916651!, 0.0!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(767.4118!, 8.0!)
        '
        'FatoraTitel
        '
        Me.FatoraTitel.AllowNull = True
        Me.FatoraTitel.Description = "عنوان الفاتورة"
        Me.FatoraTitel.Name = "FatoraTitel"
        Me.FatoraTitel.Visible = False
        '
        'FatoraSubTitel
        '
        Me.FatoraSubTitel.AllowNull = True
        Me.FatoraSubTitel.Description = "عنوان الفاتورة الفرعي"
        Me.FatoraSubTitel.Name = "FatoraSubTitel"
        Me.FatoraSubTitel.Visible = False
        '
        'PageHeader
        '
        Me.PageHeader.HeightF = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine2, Me.XrLabelNo, Me.XrLabel5, Me.XrLabel10, Me.XrLabel1, Me.Logo, Me.XrLabel4, Me.XrLabel15, Me.XrLabel16, Me.XrLabel17, Me.XrLabel7, Me.XrLabel9, Me.XrLabelTitel, Me.XrHesabInfo, Me.XrLabelEntajInfo})
        Me.ReportHeader.HeightF = 234.0835!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrLine2
        '
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(9.588192!, 220.5418!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(767.4119!, 13.54164!)
        '
        'XrLabelNo
        '
        Me.XrLabelNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الرقم الآلي: ' + [FatoraID]   + '   ' + 'رقم القيد: ' + [QaidID]")})
        Me.XrLabelNo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelNo.LocationFloat = New DevExpress.Utils.PointFloat(533.9086!, 126.7918!)
        Me.XrLabelNo.Multiline = True
        Me.XrLabelNo.Name = "XrLabelNo"
        Me.XrLabelNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelNo.SizeF = New System.Drawing.SizeF(250.5032!, 50.00005!)
        Me.XrLabelNo.StylePriority.UseFont = False
        Me.XrLabelNo.StylePriority.UseTextAlignment = False
        Me.XrLabelNo.Text = "XrLabel7"
        Me.XrLabelNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel5
        '
        Me.XrLabel5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraType")})
        Me.XrLabel5.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(487.2001!, 189.2918!)
        Me.XrLabel5.Multiline = True
        Me.XrLabel5.Name = "XrLabel5"
        Me.XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel5.SizeF = New System.Drawing.SizeF(91.94093!, 31.25!)
        Me.XrLabel5.StylePriority.UseFont = False
        Me.XrLabel5.StylePriority.UseTextAlignment = False
        Me.XrLabel5.Text = "XrLabel1"
        Me.XrLabel5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel10
        '
        Me.XrLabel10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress")})
        Me.XrLabel10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(4.374493!, 80.33333!)
        Me.XrLabel10.Multiline = True
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(761.933!, 27.12505!)
        Me.XrLabel10.StylePriority.UseFont = False
        Me.XrLabel10.StylePriority.UseTextAlignment = False
        Me.XrLabel10.Text = "XrLabel10"
        Me.XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel1
        '
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(4.291134!, 52.58334!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(761.9328!, 23.74998!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Logo
        '
        Me.Logo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[Logo]")})
        Me.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(4.374496!, 10.00002!)
        Me.Logo.Name = "Logo"
        Me.Logo.SizeF = New System.Drawing.SizeF(780.0372!, 97.4584!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel4
        '
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(4.207331!, 10.00002!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(761.933!, 37.58334!)
        Me.XrLabel4.StylePriority.UseFont = False
        Me.XrLabel4.StylePriority.UseTextAlignment = False
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel15
        '
        Me.XrLabel15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2")})
        Me.XrLabel15.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(30.55156!, 10.00002!)
        Me.XrLabel15.Multiline = True
        Me.XrLabel15.Name = "XrLabel15"
        Me.XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel15.SizeF = New System.Drawing.SizeF(756.2814!, 37.58334!)
        Me.XrLabel15.StylePriority.UseFont = False
        Me.XrLabel15.StylePriority.UseTextAlignment = False
        Me.XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel16
        '
        Me.XrLabel16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2")})
        Me.XrLabel16.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(30.63518!, 52.58334!)
        Me.XrLabel16.Multiline = True
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(756.2814!, 23.74998!)
        Me.XrLabel16.StylePriority.UseFont = False
        Me.XrLabel16.StylePriority.UseTextAlignment = False
        Me.XrLabel16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel17
        '
        Me.XrLabel17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2")})
        Me.XrLabel17.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(30.71874!, 80.33333!)
        Me.XrLabel17.Multiline = True
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(756.2813!, 27.12505!)
        Me.XrLabel17.StylePriority.UseFont = False
        Me.XrLabel17.StylePriority.UseTextAlignment = False
        Me.XrLabel17.Text = "XrLabel10"
        Me.XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel7
        '
        Me.XrLabel7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocumentDate]")})
        Me.XrLabel7.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(579.141!, 189.2918!)
        Me.XrLabel7.Multiline = True
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(143.991!, 31.25005!)
        Me.XrLabel7.StylePriority.UseFont = False
        Me.XrLabel7.StylePriority.UseTextAlignment = False
        Me.XrLabel7.Text = "XrLabel7"
        Me.XrLabel7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel7.TextFormatString = "{0:dddd, dd/MM/yyyy}"
        '
        'XrLabel9
        '
        Me.XrLabel9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SaveTime]")})
        Me.XrLabel9.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(723.132!, 189.2918!)
        Me.XrLabel9.Multiline = True
        Me.XrLabel9.Name = "XrLabel9"
        Me.XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel9.SizeF = New System.Drawing.SizeF(61.27975!, 31.25!)
        Me.XrLabel9.StylePriority.UseFont = False
        Me.XrLabel9.Text = "XrLabel7"
        '
        'XrLabelTitel
        '
        Me.XrLabelTitel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitel + ' رقــم: ' + [DocumentNo] ")})
        Me.XrLabelTitel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelTitel.LocationFloat = New DevExpress.Utils.PointFloat(4.290939!, 126.7918!)
        Me.XrLabelTitel.Multiline = True
        Me.XrLabelTitel.Name = "XrLabelTitel"
        Me.XrLabelTitel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelTitel.SizeF = New System.Drawing.SizeF(529.6176!, 50.00002!)
        Me.XrLabelTitel.StylePriority.UseBackColor = False
        Me.XrLabelTitel.StylePriority.UseFont = False
        Me.XrLabelTitel.StylePriority.UseTextAlignment = False
        Me.XrLabelTitel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrHesabInfo
        '
        Me.XrHesabInfo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'اسـم الحســـاب : ' + ?TreeName + '     ' + ?TreeInfo")})
        Me.XrHesabInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrHesabInfo.LocationFloat = New DevExpress.Utils.PointFloat(2.541676!, 189.2918!)
        Me.XrHesabInfo.Multiline = True
        Me.XrHesabInfo.Name = "XrHesabInfo"
        Me.XrHesabInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrHesabInfo.SizeF = New System.Drawing.SizeF(784.4584!, 31.25005!)
        Me.XrHesabInfo.StylePriority.UseFont = False
        Me.XrHesabInfo.StylePriority.UseTextAlignment = False
        Me.XrHesabInfo.Text = "XrLabel5"
        Me.XrHesabInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabelEntajInfo
        '
        Me.XrLabelEntajInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelEntajInfo.LocationFloat = New DevExpress.Utils.PointFloat(2.541687!, 189.2918!)
        Me.XrLabelEntajInfo.Multiline = True
        Me.XrLabelEntajInfo.Name = "XrLabelEntajInfo"
        Me.XrLabelEntajInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelEntajInfo.SizeF = New System.Drawing.SizeF(484.6583!, 31.25005!)
        Me.XrLabelEntajInfo.StylePriority.UseFont = False
        Me.XrLabelEntajInfo.StylePriority.UseTextAlignment = False
        Me.XrLabelEntajInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPictureBox1, Me.XrLabel12, Me.XrTable3, Me.UserSingImage, Me.BarCode_label, Me.XrLabelUserSing, Me.XrLabel2, Me.XrNote, Me.XrLine1})
        Me.ReportFooter.HeightF = 315.5036!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrPictureBox1
        '
        Me.XrPictureBox1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[UserSingImage]")})
        Me.XrPictureBox1.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.XrPictureBox1.LocationFloat = New DevExpress.Utils.PointFloat(142.8071!, 153.2119!)
        Me.XrPictureBox1.Name = "XrPictureBox1"
        Me.XrPictureBox1.SizeF = New System.Drawing.SizeF(300.0!, 130.0!)
        Me.XrPictureBox1.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel12
        '
        Me.XrLabel12.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?DocumentSing")})
        Me.XrLabel12.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel12.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 283.2119!)
        Me.XrLabel12.Multiline = True
        Me.XrLabel12.Name = "XrLabel12"
        Me.XrLabel12.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel12.SizeF = New System.Drawing.SizeF(786.9168!, 32.29166!)
        Me.XrLabel12.StylePriority.UseFont = False
        Me.XrLabel12.StylePriority.UseTextAlignment = False
        Me.XrLabel12.Text = "XrLabel20"
        Me.XrLabel12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrTable3
        '
        Me.XrTable3.LocationFloat = New DevExpress.Utils.PointFloat(0.08341408!, 7.999992!)
        Me.XrTable3.Name = "XrTable3"
        Me.XrTable3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.XrTable3.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow3})
        Me.XrTable3.SizeF = New System.Drawing.SizeF(784.3285!, 81.25!)
        '
        'XrTableRow3
        '
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableTotal})
        Me.XrTableRow3.Name = "XrTableRow3"
        Me.XrTableRow3.Weight = 1.0R
        '
        'XrTableTotal
        '
        Me.XrTableTotal.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLblTreeMelsavel, Me.XrAlkhasm, Me.XrFatoraAlsafy, Me.XrFatoraTotal, Me.XrLabel14, Me.XrLabel20, Me.XrLabelAlsafy, Me.XrLabelAlkhasm, Me.XrLabel21})
        Me.XrTableTotal.Multiline = True
        Me.XrTableTotal.Name = "XrTableTotal"
        Me.XrTableTotal.Text = "XrTableTotal"
        Me.XrTableTotal.Weight = 1.0R
        '
        'XrLblTreeMelsavel
        '
        Me.XrLblTreeMelsavel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?LblTreeMelsavel")})
        Me.XrLblTreeMelsavel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLblTreeMelsavel.LocationFloat = New DevExpress.Utils.PointFloat(4.124207!, 37.00009!)
        Me.XrLblTreeMelsavel.Multiline = True
        Me.XrLblTreeMelsavel.Name = "XrLblTreeMelsavel"
        Me.XrLblTreeMelsavel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLblTreeMelsavel.SizeF = New System.Drawing.SizeF(603.675!, 37.99965!)
        Me.XrLblTreeMelsavel.StylePriority.UseFont = False
        Me.XrLblTreeMelsavel.StylePriority.UseTextAlignment = False
        Me.XrLblTreeMelsavel.Text = "XrLblTreeMelsavel"
        Me.XrLblTreeMelsavel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'UserSingImage
        '
        Me.UserSingImage.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[UserSingImage]")})
        Me.UserSingImage.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.UserSingImage.LocationFloat = New DevExpress.Utils.PointFloat(466.1403!, 153.2119!)
        Me.UserSingImage.Name = "UserSingImage"
        Me.UserSingImage.SizeF = New System.Drawing.SizeF(300.0!, 130.0!)
        Me.UserSingImage.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'BarCode_label
        '
        Me.BarCode_label.AutoModule = True
        Me.BarCode_label.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocumentType] + '-' + [FatoraID]")})
        Me.BarCode_label.Font = New DevExpress.Drawing.DXFont("Segoe UI", 6.0!)
        Me.BarCode_label.LocationFloat = New DevExpress.Utils.PointFloat(10.16711!, 163.2119!)
        Me.BarCode_label.Name = "BarCode_label"
        Me.BarCode_label.Padding = New DevExpress.XtraPrinting.PaddingInfo(10, 10, 0, 0, 100.0!)
        Me.BarCode_label.ShowText = False
        Me.BarCode_label.SizeF = New System.Drawing.SizeF(108.4229!, 91.29518!)
        Me.BarCode_label.StylePriority.UseFont = False
        Me.BarCode_label.StylePriority.UseTextAlignment = False
        Me.BarCode_label.Symbology = QRCodeGS1Generator1
        Me.BarCode_label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabelUserSing
        '
        Me.XrLabelUserSing.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Underline)
        Me.XrLabelUserSing.LocationFloat = New DevExpress.Utils.PointFloat(572.4064!, 199.8371!)
        Me.XrLabelUserSing.Multiline = True
        Me.XrLabelUserSing.Name = "XrLabelUserSing"
        Me.XrLabelUserSing.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelUserSing.SizeF = New System.Drawing.SizeF(98.28372!, 38.62497!)
        Me.XrLabelUserSing.StylePriority.UseFont = False
        Me.XrLabelUserSing.StylePriority.UseTextAlignment = False
        Me.XrLabelUserSing.Text = "الـتـوقـيـع والـخـتـم "
        Me.XrLabelUserSing.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel2
        '
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Note")})
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(2.541687!, 128.2119!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(784.4583!, 25.0!)
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.StylePriority.UseTextAlignment = False
        Me.XrLabel2.Text = "XrLabel20"
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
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
        'FatoraTitel_2
        '
        Me.FatoraTitel_2.AllowNull = True
        Me.FatoraTitel_2.Description = "FatoraTitel_2"
        Me.FatoraTitel_2.Name = "FatoraTitel_2"
        Me.FatoraTitel_2.Visible = False
        '
        'FatoraSubTitel_2
        '
        Me.FatoraSubTitel_2.AllowNull = True
        Me.FatoraSubTitel_2.Description = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Name = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Visible = False
        '
        'Adress_2
        '
        Me.Adress_2.AllowNull = True
        Me.Adress_2.Description = "Adress_2"
        Me.Adress_2.Name = "Adress_2"
        Me.Adress_2.Visible = False
        '
        'TreeInfo
        '
        Me.TreeInfo.AllowNull = True
        Me.TreeInfo.Description = "TreeInfo"
        Me.TreeInfo.Name = "TreeInfo"
        Me.TreeInfo.Visible = False
        '
        'StoreInfo
        '
        Me.StoreInfo.AllowNull = True
        Me.StoreInfo.Description = "StoreInfo"
        Me.StoreInfo.Name = "StoreInfo"
        Me.StoreInfo.Visible = False
        '
        'FatoraType
        '
        Me.FatoraType.AllowNull = True
        Me.FatoraType.Description = "FatoraType"
        Me.FatoraType.Name = "FatoraType"
        Me.FatoraType.Visible = False
        '
        'DocumentSing
        '
        Me.DocumentSing.AllowNull = True
        Me.DocumentSing.Description = "DocumentSing"
        Me.DocumentSing.Name = "DocumentSing"
        Me.DocumentSing.Visible = False
        '
        'RptFatoraGrid
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageHeader, Me.PageFooter, Me.ReportFooter})
        Me.DataMember = "FatroaDT"
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.TreeName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraTitel_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.CharTotal, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraNote, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.LblTreeMelsavel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.UserName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraPCs, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraSubTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraSubTitel_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Note, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ReportTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.TreeInfo, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.StoreInfo, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraType, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.DocumentSing, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.TreeName, Me.FatoraTitel, Me.FatoraTitel_2, Me.CharTotal, Me.FatoraNote, Me.LblTreeMelsavel, Me.UserName, Me.Adress, Me.Adress_2, Me.FatoraPCs, Me.FatoraSubTitel, Me.FatoraSubTitel_2, Me.Note, Me.ReportTitel, Me.TreeInfo, Me.StoreInfo, Me.FatoraType, Me.DocumentSing})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1, Me.XrControlStyle2, Me.XrControlStyle3})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents TreeName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrControlStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle2 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle3 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents CharTotal As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents FatoraNote As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents LblTreeMelsavel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabel22 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabel37 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraPCs As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrNote As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrAlkhasm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrFatoraAlsafy As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrFatoraTotal As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel21 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel20 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel14 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelAlsafy As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelAlkhasm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents FatoraTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Note As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabelUserSing As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrHesabInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelTitel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents FatoraTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel15 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel17 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelEntajInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UserSingImage As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLblTreeMelsavel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TreeInfo As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents StoreInfo As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrTable3 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrLabel5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FatoraType As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel12 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DocumentSing As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabelNo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPictureBox1 As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
End Class
