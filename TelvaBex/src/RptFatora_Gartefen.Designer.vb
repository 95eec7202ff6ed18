<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptFatora_Gartefen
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
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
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
        Me.Xr_sar = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_kmia = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell23 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell17 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        Me.DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrTable2 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell16 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell22 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell13 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrLabelNo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel8 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel7 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrHesabInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel9 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel11 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabelEntajInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrLabel21 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel20 = New DevExpress.XtraReports.UI.XRLabel()
        Me.Xr_fat_piece = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel12 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelAlkhasm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelAlsafy = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFatoraTotal = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFatoraAlsafy = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrAlkhasm = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrNote = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelUserSing = New DevExpress.XtraReports.UI.XRLabel()
        Me.BarCode_label = New DevExpress.XtraReports.UI.XRBarCode()
        Me.UserSingImage = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLblTreeMelsavel = New DevExpress.XtraReports.UI.XRLabel()
        Me.Note = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TreeInfo = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraType = New DevExpress.XtraReports.Parameters.Parameter()
        Me.DocumentSing = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(412.0027!, 18.83338!)
        Me.XrLabel3.StylePriority.UseFont = False
        Me.XrLabel3.StylePriority.UseTextAlignment = False
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel3.Text = CStr(TelvaBexModule.SystemTypeText2)
        Me.XrLabel3.LockedInUserDesigner = True
        '
        'XrLabel37
        '
        Me.XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        Me.XrLabel37.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(571.235!, 10.00004!)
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
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(492.0488!, 9.999974!)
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
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(663.7975!, 10.00036!)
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
        Me.XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(414.5443!, 9.076818!)
        Me.XrPageInfo1.Name = "XrPageInfo1"
        Me.XrPageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo1.SizeF = New System.Drawing.SizeF(72.22659!, 18.83335!)
        Me.XrPageInfo1.StylePriority.UseFont = False
        Me.XrPageInfo1.TextFormatString = "{0} / {1}"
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
        'Xr_sar
        '
        Me.Xr_sar.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrSar]")})
        Me.Xr_sar.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.Xr_sar.Multiline = True
        Me.Xr_sar.Name = "Xr_sar"
        Me.Xr_sar.StylePriority.UseFont = False
        Me.Xr_sar.StylePriority.UseTextAlignment = False
        Me.Xr_sar.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sar.TextFormatString = "{0:N3}"
        Me.Xr_sar.Weight = 0.18583644093963056R
        '
        'Xr_kmia
        '
        Me.Xr_kmia.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FatoraKmia]")})
        Me.Xr_kmia.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.Xr_kmia.Multiline = True
        Me.Xr_kmia.Name = "Xr_kmia"
        Me.Xr_kmia.StylePriority.UseFont = False
        Me.Xr_kmia.StylePriority.UseTextAlignment = False
        Me.Xr_kmia.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_kmia.TextFormatString = "{0:#}"
        Me.Xr_kmia.Weight = 0.15755978907470808R
        '
        'XrTableCell3
        '
        Me.XrTableCell3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName] + NewLine() + [ItemAledafat]" & Global.Microsoft.VisualBasic.ChrW(13))})
        Me.XrTableCell3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrTableCell3.Multiline = True
        Me.XrTableCell3.Name = "XrTableCell3"
        Me.XrTableCell3.StylePriority.UseFont = False
        Me.XrTableCell3.StylePriority.UseTextAlignment = False
        Me.XrTableCell3.Text = "XrTableCell3"
        Me.XrTableCell3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell3.Weight = 0.5989834174749465R
        '
        'XrTableCell15
        '
        Me.XrTableCell15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumRecordNumber()")})
        Me.XrTableCell15.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrTableCell15.Multiline = True
        Me.XrTableCell15.Name = "XrTableCell15"
        Me.XrTableCell15.StylePriority.UseFont = False
        Me.XrTableCell15.StylePriority.UseTextAlignment = False
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.Page
        Me.XrTableCell15.Summary = XrSummary1
        Me.XrTableCell15.Text = "XrTableCell15"
        Me.XrTableCell15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell15.Weight = 0.08841716118514176R
        '
        'XrTableRow1
        '
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell15, Me.XrTableCell2, Me.XrTableCell6, Me.XrTableCell23, Me.XrTableCell3, Me.XrTableCell7, Me.Xr_kmia, Me.Xr_sar, Me.XrTableCell17})
        Me.XrTableRow1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrTableRow1.Name = "XrTableRow1"
        Me.XrTableRow1.OddStyleName = "XrControlStyle1"
        Me.XrTableRow1.StylePriority.UseFont = False
        Me.XrTableRow1.Weight = 12.983954372860392R
        '
        'XrTableCell2
        '
        Me.XrTableCell2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DefultItemBarcode]")})
        Me.XrTableCell2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrTableCell2.Multiline = True
        Me.XrTableCell2.Name = "XrTableCell2"
        Me.XrTableCell2.StylePriority.UseFont = False
        Me.XrTableCell2.StylePriority.UseTextAlignment = False
        Me.XrTableCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell2.Weight = 0.19045246608519575R
        '
        'XrTableCell6
        '
        Me.XrTableCell6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemGlassType]")})
        Me.XrTableCell6.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrTableCell6.Multiline = True
        Me.XrTableCell6.Name = "XrTableCell6"
        Me.XrTableCell6.StylePriority.UseFont = False
        Me.XrTableCell6.StylePriority.UseTextAlignment = False
        Me.XrTableCell6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell6.Weight = 0.19308894751436512R
        '
        'XrTableCell23
        '
        Me.XrTableCell23.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemCarName]")})
        Me.XrTableCell23.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrTableCell23.Multiline = True
        Me.XrTableCell23.Name = "XrTableCell23"
        Me.XrTableCell23.StylePriority.UseFont = False
        Me.XrTableCell23.StylePriority.UseTextAlignment = False
        Me.XrTableCell23.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell23.Weight = 0.2414958785065108R
        '
        'XrTableCell7
        '
        Me.XrTableCell7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemGlassColor]")})
        Me.XrTableCell7.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrTableCell7.Multiline = True
        Me.XrTableCell7.Name = "XrTableCell7"
        Me.XrTableCell7.StylePriority.UseFont = False
        Me.XrTableCell7.StylePriority.UseTextAlignment = False
        Me.XrTableCell7.Text = "XrTableCell7"
        Me.XrTableCell7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell7.Weight = 0.2150570630076205R
        '
        'XrTableCell17
        '
        Me.XrTableCell17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sum]")})
        Me.XrTableCell17.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrTableCell17.Multiline = True
        Me.XrTableCell17.Name = "XrTableCell17"
        Me.XrTableCell17.StylePriority.UseFont = False
        Me.XrTableCell17.StylePriority.UseTextAlignment = False
        Me.XrTableCell17.Text = "XrTableCell17"
        Me.XrTableCell17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell17.TextFormatString = "{0:N3}"
        Me.XrTableCell17.Weight = 0.25102824024412274R
        '
        'XrTable1
        '
        Me.XrTable1.Font = New DevExpress.Drawing.DXFont("Times New Roman", 9.0!)
        Me.XrTable1.LocationFloat = New DevExpress.Utils.PointFloat(0.0001443252!, 0.0!)
        Me.XrTable1.Name = "XrTable1"
        Me.XrTable1.OddStyleName = "XrControlStyle1"
        Me.XrTable1.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow1})
        Me.XrTable1.SizeF = New System.Drawing.SizeF(786.9999!, 35.0!)
        Me.XrTable1.StylePriority.UseFont = False
        Me.XrTable1.StylePriority.UseTextAlignment = False
        Me.XrTable1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Detail1
        '
        Me.Detail1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable1})
        Me.Detail1.HeightF = 39.79152!
        Me.Detail1.Name = "Detail1"
        '
        'DetailReport
        '
        Me.DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.Detail1})
        Me.DetailReport.Level = 0
        Me.DetailReport.Name = "DetailReport"
        '
        'XrLine1
        '
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(10.16712!, 0.0!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(766.8329!, 8.0!)
        '
        'FatoraTitel
        '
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
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine2, Me.XrTable2})
        Me.PageHeader.HeightF = 41.99999!
        Me.PageHeader.Name = "PageHeader"
        '
        'XrLine2
        '
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(10.16712!, 29.99999!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(766.8329!, 8.000002!)
        '
        'XrTable2
        '
        Me.XrTable2.Font = New DevExpress.Drawing.DXFont("Times New Roman", 9.75!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTable2.LocationFloat = New DevExpress.Utils.PointFloat(0.0002053604!, 0.0!)
        Me.XrTable2.Name = "XrTable2"
        Me.XrTable2.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow2})
        Me.XrTable2.SizeF = New System.Drawing.SizeF(786.9998!, 30.0!)
        Me.XrTable2.StylePriority.UseFont = False
        Me.XrTable2.StylePriority.UseTextAlignment = False
        Me.XrTable2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrTableRow2
        '
        Me.XrTableRow2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell16, Me.XrTableCell1, Me.XrTableCell22, Me.XrTableCell14, Me.XrTableCell10, Me.XrTableCell4, Me.XrTableCell12, Me.XrTableCell13, Me.XrTableCell5})
        Me.XrTableRow2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrTableRow2.Name = "XrTableRow2"
        Me.XrTableRow2.StylePriority.UseBackColor = False
        Me.XrTableRow2.StylePriority.UseFont = False
        Me.XrTableRow2.Weight = 18.127947674808276R
        '
        'XrTableCell16
        '
        Me.XrTableCell16.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell16.Multiline = True
        Me.XrTableCell16.Name = "XrTableCell16"
        Me.XrTableCell16.StylePriority.UseFont = False
        Me.XrTableCell16.StylePriority.UseTextAlignment = False
        Me.XrTableCell16.Text = "ت.م"
        Me.XrTableCell16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell16.Weight = 0.08710169698070801R
        '
        'XrTableCell1
        '
        Me.XrTableCell1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell1.Multiline = True
        Me.XrTableCell1.Name = "XrTableCell1"
        Me.XrTableCell1.StylePriority.UseFont = False
        Me.XrTableCell1.StylePriority.UseTextAlignment = False
        Me.XrTableCell1.Text = "الباركود"
        Me.XrTableCell1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell1.Weight = 0.18761963688988115R
        '
        'XrTableCell22
        '
        Me.XrTableCell22.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell22.Multiline = True
        Me.XrTableCell22.Name = "XrTableCell22"
        Me.XrTableCell22.StylePriority.UseFont = False
        Me.XrTableCell22.StylePriority.UseTextAlignment = False
        Me.XrTableCell22.Text = "نوع الزجاج"
        Me.XrTableCell22.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell22.Weight = 0.1902168996999719R
        '
        'XrTableCell14
        '
        Me.XrTableCell14.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell14.Multiline = True
        Me.XrTableCell14.Name = "XrTableCell14"
        Me.XrTableCell14.StylePriority.UseFont = False
        Me.XrTableCell14.StylePriority.UseTextAlignment = False
        Me.XrTableCell14.Text = "اسم السيارة"
        Me.XrTableCell14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell14.Weight = 0.23790381756008405R
        '
        'XrTableCell10
        '
        Me.XrTableCell10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell10.Multiline = True
        Me.XrTableCell10.Name = "XrTableCell10"
        Me.XrTableCell10.StylePriority.UseFont = False
        Me.XrTableCell10.StylePriority.UseTextAlignment = False
        Me.XrTableCell10.Text = "اسم الصـنـف"
        Me.XrTableCell10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell10.Weight = 0.5900739943210085R
        '
        'XrTableCell4
        '
        Me.XrTableCell4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell4.Multiline = True
        Me.XrTableCell4.Name = "XrTableCell4"
        Me.XrTableCell4.StylePriority.UseFont = False
        Me.XrTableCell4.StylePriority.UseTextAlignment = False
        Me.XrTableCell4.Text = "لون الزجاج"
        Me.XrTableCell4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell4.Weight = 0.21185866139238227R
        '
        'XrTableCell12
        '
        Me.XrTableCell12.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell12.Multiline = True
        Me.XrTableCell12.Name = "XrTableCell12"
        Me.XrTableCell12.StylePriority.UseFont = False
        Me.XrTableCell12.StylePriority.UseTextAlignment = False
        Me.XrTableCell12.Text = "الكمية"
        Me.XrTableCell12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell12.Weight = 0.15521604513499299R
        '
        'XrTableCell13
        '
        Me.XrTableCell13.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell13.Multiline = True
        Me.XrTableCell13.Name = "XrTableCell13"
        Me.XrTableCell13.StylePriority.UseFont = False
        Me.XrTableCell13.StylePriority.UseTextAlignment = False
        Me.XrTableCell13.Text = "السعر"
        Me.XrTableCell13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell13.Weight = 0.1830723769132014R
        '
        'XrTableCell5
        '
        Me.XrTableCell5.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTableCell5.Multiline = True
        Me.XrTableCell5.Name = "XrTableCell5"
        Me.XrTableCell5.StylePriority.UseFont = False
        Me.XrTableCell5.StylePriority.UseTextAlignment = False
        Me.XrTableCell5.Text = "الإجمالي"
        Me.XrTableCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell5.Weight = 0.24729415514858097R
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabelNo, Me.XrLabel5, Me.XrLabel10, Me.XrLabel1, Me.XrLabel4, Me.XrLabel6, Me.XrLabel8, Me.XrLabel17, Me.XrLabel7, Me.XrHesabInfo, Me.XrLabel9, Me.XrLabel11, Me.Logo, Me.XrLabelEntajInfo})
        Me.ReportHeader.HeightF = 230.1251!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrLabelNo
        '
        Me.XrLabelNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الرقم الآلي: ' + [FatoraID]   + '   ' + 'رقم القيد: ' + [QaidID]")})
        Me.XrLabelNo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelNo.LocationFloat = New DevExpress.Utils.PointFloat(533.9086!, 131.8334!)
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
        Me.XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(495.9553!, 194.3334!)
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
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(4.458178!, 80.33333!)
        Me.XrLabel10.Multiline = True
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(759.2245!, 27.12505!)
        Me.XrLabel10.StylePriority.UseFont = False
        Me.XrLabel10.StylePriority.UseTextAlignment = False
        Me.XrLabel10.Text = "XrLabel10"
        Me.XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel1
        '
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(4.374744!, 52.58334!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(759.2245!, 23.74998!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel4
        '
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(4.291016!, 10.00001!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(759.2245!, 37.58334!)
        Me.XrLabel4.StylePriority.UseFont = False
        Me.XrLabel4.StylePriority.UseTextAlignment = False
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel6
        '
        Me.XrLabel6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2")})
        Me.XrLabel6.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(30.63539!, 10.00001!)
        Me.XrLabel6.Multiline = True
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(751.3688!, 37.58334!)
        Me.XrLabel6.StylePriority.UseFont = False
        Me.XrLabel6.StylePriority.UseTextAlignment = False
        Me.XrLabel6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel8
        '
        Me.XrLabel8.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2")})
        Me.XrLabel8.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel8.LocationFloat = New DevExpress.Utils.PointFloat(30.71887!, 52.58334!)
        Me.XrLabel8.Multiline = True
        Me.XrLabel8.Name = "XrLabel8"
        Me.XrLabel8.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel8.SizeF = New System.Drawing.SizeF(751.369!, 23.74998!)
        Me.XrLabel8.StylePriority.UseFont = False
        Me.XrLabel8.StylePriority.UseTextAlignment = False
        Me.XrLabel8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel17
        '
        Me.XrLabel17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2")})
        Me.XrLabel17.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(30.80238!, 80.33333!)
        Me.XrLabel17.Multiline = True
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(751.3689!, 27.12505!)
        Me.XrLabel17.StylePriority.UseFont = False
        Me.XrLabel17.StylePriority.UseTextAlignment = False
        Me.XrLabel17.Text = "XrLabel10"
        Me.XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel7
        '
        Me.XrLabel7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocumentDate]")})
        Me.XrLabel7.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel7.LocationFloat = New DevExpress.Utils.PointFloat(587.8961!, 194.3334!)
        Me.XrLabel7.Multiline = True
        Me.XrLabel7.Name = "XrLabel7"
        Me.XrLabel7.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel7.SizeF = New System.Drawing.SizeF(137.741!, 31.25003!)
        Me.XrLabel7.StylePriority.UseFont = False
        Me.XrLabel7.StylePriority.UseTextAlignment = False
        Me.XrLabel7.Text = "XrLabel7"
        Me.XrLabel7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel7.TextFormatString = "{0:dddd, dd/MM/yyyy}"
        '
        'XrHesabInfo
        '
        Me.XrHesabInfo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'اسـم الحســـاب : ' + ?TreeName + '     ' + ?TreeInfo")})
        Me.XrHesabInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrHesabInfo.LocationFloat = New DevExpress.Utils.PointFloat(2.541735!, 194.3334!)
        Me.XrHesabInfo.Multiline = True
        Me.XrHesabInfo.Name = "XrHesabInfo"
        Me.XrHesabInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrHesabInfo.SizeF = New System.Drawing.SizeF(784.4583!, 31.25003!)
        Me.XrHesabInfo.StylePriority.UseFont = False
        Me.XrHesabInfo.StylePriority.UseTextAlignment = False
        Me.XrHesabInfo.Text = "XrLabel5"
        Me.XrHesabInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel9
        '
        Me.XrLabel9.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SaveTime]")})
        Me.XrLabel9.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel9.LocationFloat = New DevExpress.Utils.PointFloat(725.6373!, 194.3334!)
        Me.XrLabel9.Multiline = True
        Me.XrLabel9.Name = "XrLabel9"
        Me.XrLabel9.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel9.SizeF = New System.Drawing.SizeF(61.27975!, 31.25!)
        Me.XrLabel9.StylePriority.UseFont = False
        Me.XrLabel9.Text = "XrLabel7"
        '
        'XrLabel11
        '
        Me.XrLabel11.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitel + ' رقــم: ' + [DocumentNo] ")})
        Me.XrLabel11.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel11.LocationFloat = New DevExpress.Utils.PointFloat(4.290939!, 131.8334!)
        Me.XrLabel11.Multiline = True
        Me.XrLabel11.Name = "XrLabel11"
        Me.XrLabel11.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel11.SizeF = New System.Drawing.SizeF(529.6176!, 50.00002!)
        Me.XrLabel11.StylePriority.UseBackColor = False
        Me.XrLabel11.StylePriority.UseFont = False
        Me.XrLabel11.StylePriority.UseTextAlignment = False
        Me.XrLabel11.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Logo
        '
        Me.Logo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[Logo]")})
        Me.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(2.541702!, 10.00001!)
        Me.Logo.Name = "Logo"
        Me.Logo.SizeF = New System.Drawing.SizeF(777.7131!, 97.4584!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabelEntajInfo
        '
        Me.XrLabelEntajInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelEntajInfo.LocationFloat = New DevExpress.Utils.PointFloat(2.541748!, 194.3334!)
        Me.XrLabelEntajInfo.Multiline = True
        Me.XrLabelEntajInfo.Name = "XrLabelEntajInfo"
        Me.XrLabelEntajInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelEntajInfo.SizeF = New System.Drawing.SizeF(493.4136!, 31.25003!)
        Me.XrLabelEntajInfo.StylePriority.UseFont = False
        Me.XrLabelEntajInfo.StylePriority.UseTextAlignment = False
        Me.XrLabelEntajInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel21, Me.XrLabel20, Me.Xr_fat_piece, Me.XrLabel12, Me.XrLabel14, Me.XrLabelAlkhasm, Me.XrLabelAlsafy, Me.XrFatoraTotal, Me.XrFatoraAlsafy, Me.XrAlkhasm, Me.XrNote, Me.XrLabel2, Me.XrLabelUserSing, Me.BarCode_label, Me.UserSingImage, Me.XrLblTreeMelsavel, Me.XrLine1})
        Me.ReportFooter.HeightF = 315.5036!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrLabel21
        '
        Me.XrLabel21.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel21.LocationFloat = New DevExpress.Utils.PointFloat(4.124207!, 12.00002!)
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
        Me.XrLabel20.LocationFloat = New DevExpress.Utils.PointFloat(105.9235!, 12.00002!)
        Me.XrLabel20.Multiline = True
        Me.XrLabel20.Name = "XrLabel20"
        Me.XrLabel20.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel20.SizeF = New System.Drawing.SizeF(414.4896!, 25.0!)
        Me.XrLabel20.StylePriority.UseFont = False
        Me.XrLabel20.StylePriority.UseTextAlignment = False
        Me.XrLabel20.Text = "XrLabel20"
        Me.XrLabel20.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'Xr_fat_piece
        '
        Me.Xr_fat_piece.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Xr_fat_piece.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraPCs")})
        Me.Xr_fat_piece.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.Xr_fat_piece.LocationFloat = New DevExpress.Utils.PointFloat(520.413!, 11.99989!)
        Me.Xr_fat_piece.Multiline = True
        Me.Xr_fat_piece.Name = "Xr_fat_piece"
        Me.Xr_fat_piece.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.Xr_fat_piece.SizeF = New System.Drawing.SizeF(80.05795!, 25.0!)
        Me.Xr_fat_piece.StylePriority.UseBackColor = False
        Me.Xr_fat_piece.StylePriority.UseFont = False
        Me.Xr_fat_piece.StylePriority.UseTextAlignment = False
        Me.Xr_fat_piece.Text = "XrLabel1"
        Me.Xr_fat_piece.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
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
        'XrLabel14
        '
        Me.XrLabel14.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(600.4708!, 12.00015!)
        Me.XrLabel14.Multiline = True
        Me.XrLabel14.Name = "XrLabel14"
        Me.XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel14.SizeF = New System.Drawing.SizeF(71.3335!, 25.0!)
        Me.XrLabel14.StylePriority.UseFont = False
        Me.XrLabel14.StylePriority.UseTextAlignment = False
        Me.XrLabel14.Text = "الإجـمـالـي :"
        Me.XrLabel14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelAlkhasm
        '
        Me.XrLabelAlkhasm.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelAlkhasm.LocationFloat = New DevExpress.Utils.PointFloat(600.4708!, 37.00002!)
        Me.XrLabelAlkhasm.Multiline = True
        Me.XrLabelAlkhasm.Name = "XrLabelAlkhasm"
        Me.XrLabelAlkhasm.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelAlkhasm.SizeF = New System.Drawing.SizeF(71.3335!, 25.0!)
        Me.XrLabelAlkhasm.StylePriority.UseFont = False
        Me.XrLabelAlkhasm.StylePriority.UseTextAlignment = False
        Me.XrLabelAlkhasm.Text = "الـخـصـم :"
        Me.XrLabelAlkhasm.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelAlsafy
        '
        Me.XrLabelAlsafy.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelAlsafy.LocationFloat = New DevExpress.Utils.PointFloat(600.4708!, 61.99977!)
        Me.XrLabelAlsafy.Multiline = True
        Me.XrLabelAlsafy.Name = "XrLabelAlsafy"
        Me.XrLabelAlsafy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelAlsafy.SizeF = New System.Drawing.SizeF(71.3335!, 24.99999!)
        Me.XrLabelAlsafy.StylePriority.UseFont = False
        Me.XrLabelAlsafy.StylePriority.UseTextAlignment = False
        Me.XrLabelAlsafy.Text = "الـصـافـي :"
        Me.XrLabelAlsafy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrFatoraTotal
        '
        Me.XrFatoraTotal.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrFatoraTotal]")})
        Me.XrFatoraTotal.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFatoraTotal.LocationFloat = New DevExpress.Utils.PointFloat(673.8873!, 12.00002!)
        Me.XrFatoraTotal.Multiline = True
        Me.XrFatoraTotal.Name = "XrFatoraTotal"
        Me.XrFatoraTotal.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFatoraTotal.SizeF = New System.Drawing.SizeF(103.0295!, 25.0!)
        Me.XrFatoraTotal.StylePriority.UseFont = False
        Me.XrFatoraTotal.StylePriority.UseTextAlignment = False
        Me.XrFatoraTotal.Text = "XrLabel1"
        Me.XrFatoraTotal.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrFatoraTotal.TextFormatString = "{0:N3}"
        '
        'XrFatoraAlsafy
        '
        Me.XrFatoraAlsafy.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrFatoraAlsafy]")})
        Me.XrFatoraAlsafy.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFatoraAlsafy.LocationFloat = New DevExpress.Utils.PointFloat(673.9706!, 62.00002!)
        Me.XrFatoraAlsafy.Multiline = True
        Me.XrFatoraAlsafy.Name = "XrFatoraAlsafy"
        Me.XrFatoraAlsafy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFatoraAlsafy.SizeF = New System.Drawing.SizeF(103.0294!, 25.0!)
        Me.XrFatoraAlsafy.StylePriority.UseFont = False
        Me.XrFatoraAlsafy.StylePriority.UseTextAlignment = False
        Me.XrFatoraAlsafy.Text = "XrLabel3"
        Me.XrFatoraAlsafy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrFatoraAlsafy.TextFormatString = "{0:N3}"
        '
        'XrAlkhasm
        '
        Me.XrAlkhasm.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CurrFatoraAlkhasm]")})
        Me.XrAlkhasm.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrAlkhasm.LocationFloat = New DevExpress.Utils.PointFloat(673.8876!, 37.00002!)
        Me.XrAlkhasm.Multiline = True
        Me.XrAlkhasm.Name = "XrAlkhasm"
        Me.XrAlkhasm.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrAlkhasm.SizeF = New System.Drawing.SizeF(103.0294!, 25.0!)
        Me.XrAlkhasm.StylePriority.UseFont = False
        Me.XrAlkhasm.StylePriority.UseTextAlignment = False
        Me.XrAlkhasm.Text = "XrLabel2"
        Me.XrAlkhasm.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrAlkhasm.TextFormatString = "{0:N3}"
        '
        'XrNote
        '
        Me.XrNote.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraNote")})
        Me.XrNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrNote.LocationFloat = New DevExpress.Utils.PointFloat(4.458186!, 93.21181!)
        Me.XrNote.Multiline = True
        Me.XrNote.Name = "XrNote"
        Me.XrNote.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrNote.SizeF = New System.Drawing.SizeF(772.4587!, 25.00001!)
        Me.XrNote.StylePriority.UseFont = False
        Me.XrNote.StylePriority.UseTextAlignment = False
        Me.XrNote.Text = "XrLabel17"
        Me.XrNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel2
        '
        Me.XrLabel2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Note")})
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(4.458183!, 128.2119!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(772.4586!, 25.0!)
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.StylePriority.UseTextAlignment = False
        Me.XrLabel2.Text = "XrLabel20"
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabelUserSing
        '
        Me.XrLabelUserSing.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Underline)
        Me.XrLabelUserSing.LocationFloat = New DevExpress.Utils.PointFloat(583.183!, 199.8371!)
        Me.XrLabelUserSing.Multiline = True
        Me.XrLabelUserSing.Name = "XrLabelUserSing"
        Me.XrLabelUserSing.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelUserSing.SizeF = New System.Drawing.SizeF(98.28372!, 38.62497!)
        Me.XrLabelUserSing.StylePriority.UseFont = False
        Me.XrLabelUserSing.StylePriority.UseTextAlignment = False
        Me.XrLabelUserSing.Text = "الـتـوقـيـع والـخـتـم "
        Me.XrLabelUserSing.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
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
        'UserSingImage
        '
        Me.UserSingImage.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "ImageSource", "[UserSingImage]")})
        Me.UserSingImage.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.UserSingImage.LocationFloat = New DevExpress.Utils.PointFloat(476.9168!, 153.2119!)
        Me.UserSingImage.Name = "UserSingImage"
        Me.UserSingImage.SizeF = New System.Drawing.SizeF(300.0!, 130.0!)
        Me.UserSingImage.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLblTreeMelsavel
        '
        Me.XrLblTreeMelsavel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?LblTreeMelsavel")})
        Me.XrLblTreeMelsavel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLblTreeMelsavel.LocationFloat = New DevExpress.Utils.PointFloat(4.20752!, 49.0001!)
        Me.XrLblTreeMelsavel.Multiline = True
        Me.XrLblTreeMelsavel.Name = "XrLblTreeMelsavel"
        Me.XrLblTreeMelsavel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLblTreeMelsavel.SizeF = New System.Drawing.SizeF(596.2634!, 37.99965!)
        Me.XrLblTreeMelsavel.StylePriority.UseFont = False
        Me.XrLblTreeMelsavel.StylePriority.UseTextAlignment = False
        Me.XrLblTreeMelsavel.Text = "XrLblTreeMelsavel"
        Me.XrLblTreeMelsavel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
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
        Me.FatoraTitel_2.Description = "FatoraTitel_2"
        Me.FatoraTitel_2.Name = "FatoraTitel_2"
        Me.FatoraTitel_2.Visible = False
        '
        'FatoraSubTitel_2
        '
        Me.FatoraSubTitel_2.Description = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Name = "FatoraSubTitel_2"
        Me.FatoraSubTitel_2.Visible = False
        '
        'Adress_2
        '
        Me.Adress_2.Description = "Adress_2"
        Me.Adress_2.Name = "Adress_2"
        Me.Adress_2.Type = GetType(String)
        Me.Adress_2.ValueInfo = ""
        Me.Adress_2.Visible = False
        '
        'TreeInfo
        '
        Me.TreeInfo.AllowNull = True
        Me.TreeInfo.Description = "TreeInfo"
        Me.TreeInfo.Name = "TreeInfo"
        Me.TreeInfo.Visible = False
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
        'RptFatora_Gartefen
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageHeader, Me.PageFooter, Me.ReportFooter, Me.DetailReport})
        Me.DataMember = "FatroaDT"
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.TreeName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraTitel_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.CharTotal, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraNote, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.LblTreeMelsavel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.UserName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Adress_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraPCs, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraSubTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraSubTitel_2, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Note, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ReportTitel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.TreeInfo, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FatoraType, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.DocumentSing, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.TreeName, Me.FatoraTitel, Me.FatoraTitel_2, Me.CharTotal, Me.FatoraNote, Me.LblTreeMelsavel, Me.UserName, Me.Adress, Me.Adress_2, Me.FatoraPCs, Me.FatoraSubTitel, Me.FatoraSubTitel_2, Me.Note, Me.ReportTitel, Me.TreeInfo, Me.FatoraType, Me.DocumentSing})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1, Me.XrControlStyle2, Me.XrControlStyle3})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents Xr_sar As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_kmia As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTable1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents Detail1 As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents DetailReport As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents FatoraTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrTable2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell16 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell13 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents Note As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ReportTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel7 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrHesabInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel9 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel11 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell17 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell23 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell22 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents FatoraTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel8 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel17 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelEntajInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TreeInfo As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel14 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelAlkhasm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelAlsafy As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrFatoraTotal As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrFatoraAlsafy As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrAlkhasm As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrNote As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelUserSing As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents BarCode_label As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents UserSingImage As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLblTreeMelsavel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FatoraType As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel12 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DocumentSing As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel21 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel20 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Xr_fat_piece As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelNo As DevExpress.XtraReports.UI.XRLabel
End Class
