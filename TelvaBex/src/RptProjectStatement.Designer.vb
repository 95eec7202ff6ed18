<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptProjectStatement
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

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrLogo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrFacilityName = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFacilitySubtitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrFacilityAddress = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrInfoTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrInfoLabels = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrInfoCaption0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCaption5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoValues = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrInfoProjectNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoProjectName = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoCustomer = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoState = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoDates = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrInfoPeriod = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSummaryTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrSummaryTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrSummaryLabels = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSummaryCaption0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSummaryCaption1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSummaryCaption2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSummaryCaption3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSummaryCaption4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSummaryCaption5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSummaryValues = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSumRevenue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumCost = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumProfit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumMargin = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumReceipts = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSumPayments = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrSectionTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrDataTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrDataRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrCell0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrNote = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrSignTable = New DevExpress.XtraReports.UI.XRTable()
        Me.XrSignSpace = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSignSpace0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignSpace4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaptions = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrSignCaption0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrSignCaption4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrPrintedBy = New DevExpress.XtraReports.UI.XRLabel()
        CType(Me.XrInfoTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrSummaryTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrDataTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrSignTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 30.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 30.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLogo, Me.XrFacilityName, Me.XrFacilitySubtitle, Me.XrFacilityAddress, Me.XrTitle, Me.XrInfoTable, Me.XrSummaryTitle, Me.XrSummaryTable})
        Me.ReportHeader.HeightF = 262.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrLogo
        '
        Me.XrLogo.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrLogo.Name = "XrLogo"
        Me.XrLogo.SizeF = New System.Drawing.SizeF(76.0!, 66.0!)
        Me.XrLogo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        Me.XrLogo.Visible = False
        '
        'XrFacilityName
        '
        Me.XrFacilityName.CanGrow = False
        Me.XrFacilityName.Font = New DevExpress.Drawing.DXFont("Tahoma", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrFacilityName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrFacilityName.LocationFloat = New DevExpress.Utils.PointFloat(84.0!, 0.0!)
        Me.XrFacilityName.Name = "XrFacilityName"
        Me.XrFacilityName.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFacilityName.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrFacilityName.SizeF = New System.Drawing.SizeF(683.0!, 28.0!)
        Me.XrFacilityName.StylePriority.UseFont = False
        Me.XrFacilityName.StylePriority.UseForeColor = False
        Me.XrFacilityName.StylePriority.UseTextAlignment = False
        Me.XrFacilityName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrFacilitySubtitle
        '
        Me.XrFacilitySubtitle.CanGrow = False
        Me.XrFacilitySubtitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrFacilitySubtitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrFacilitySubtitle.LocationFloat = New DevExpress.Utils.PointFloat(84.0!, 28.0!)
        Me.XrFacilitySubtitle.Name = "XrFacilitySubtitle"
        Me.XrFacilitySubtitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFacilitySubtitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrFacilitySubtitle.SizeF = New System.Drawing.SizeF(683.0!, 18.0!)
        Me.XrFacilitySubtitle.StylePriority.UseFont = False
        Me.XrFacilitySubtitle.StylePriority.UseForeColor = False
        Me.XrFacilitySubtitle.StylePriority.UseTextAlignment = False
        Me.XrFacilitySubtitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrFacilityAddress
        '
        Me.XrFacilityAddress.CanGrow = False
        Me.XrFacilityAddress.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!)
        Me.XrFacilityAddress.ForeColor = System.Drawing.Color.FromArgb(CType(CType(85, Byte), Integer), CType(CType(98, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.XrFacilityAddress.LocationFloat = New DevExpress.Utils.PointFloat(84.0!, 46.0!)
        Me.XrFacilityAddress.Name = "XrFacilityAddress"
        Me.XrFacilityAddress.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrFacilityAddress.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrFacilityAddress.SizeF = New System.Drawing.SizeF(683.0!, 16.0!)
        Me.XrFacilityAddress.StylePriority.UseFont = False
        Me.XrFacilityAddress.StylePriority.UseForeColor = False
        Me.XrFacilityAddress.StylePriority.UseTextAlignment = False
        Me.XrFacilityAddress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrTitle
        '
        Me.XrTitle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.XrTitle.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.XrTitle.BorderWidth = 2.0!
        Me.XrTitle.CanGrow = False
        Me.XrTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 74.0!)
        Me.XrTitle.Name = "XrTitle"
        Me.XrTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrTitle.SizeF = New System.Drawing.SizeF(767.0!, 32.0!)
        Me.XrTitle.StylePriority.UseFont = False
        Me.XrTitle.StylePriority.UseForeColor = False
        Me.XrTitle.StylePriority.UseTextAlignment = False
        Me.XrTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrInfoTable
        '
        Me.XrInfoTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 114.0!)
        Me.XrInfoTable.Name = "XrInfoTable"
        Me.XrInfoTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrInfoLabels, Me.XrInfoValues})
        Me.XrInfoTable.SizeF = New System.Drawing.SizeF(767.0!, 54.0!)
        '
        'XrInfoLabels
        '
        Me.XrInfoLabels.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrInfoCaption0, Me.XrInfoCaption1, Me.XrInfoCaption2, Me.XrInfoCaption3, Me.XrInfoCaption4, Me.XrInfoCaption5})
        Me.XrInfoLabels.Name = "XrInfoLabels"
        Me.XrInfoLabels.Weight = 22.0R
        '
        'XrInfoCaption0
        '
        Me.XrInfoCaption0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption0.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption0.Multiline = True
        Me.XrInfoCaption0.Name = "XrInfoCaption0"
        Me.XrInfoCaption0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption0.StylePriority.UseBackColor = False
        Me.XrInfoCaption0.StylePriority.UseBorderColor = False
        Me.XrInfoCaption0.StylePriority.UseBorders = False
        Me.XrInfoCaption0.StylePriority.UseFont = False
        Me.XrInfoCaption0.StylePriority.UseForeColor = False
        Me.XrInfoCaption0.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption0.Text = "الكود"
        Me.XrInfoCaption0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption0.Weight = 0.9R
        '
        'XrInfoCaption1
        '
        Me.XrInfoCaption1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption1.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption1.Multiline = True
        Me.XrInfoCaption1.Name = "XrInfoCaption1"
        Me.XrInfoCaption1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption1.StylePriority.UseBackColor = False
        Me.XrInfoCaption1.StylePriority.UseBorderColor = False
        Me.XrInfoCaption1.StylePriority.UseBorders = False
        Me.XrInfoCaption1.StylePriority.UseFont = False
        Me.XrInfoCaption1.StylePriority.UseForeColor = False
        Me.XrInfoCaption1.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption1.Text = "المشروع"
        Me.XrInfoCaption1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption1.Weight = 2.0R
        '
        'XrInfoCaption2
        '
        Me.XrInfoCaption2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption2.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption2.Multiline = True
        Me.XrInfoCaption2.Name = "XrInfoCaption2"
        Me.XrInfoCaption2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption2.StylePriority.UseBackColor = False
        Me.XrInfoCaption2.StylePriority.UseBorderColor = False
        Me.XrInfoCaption2.StylePriority.UseBorders = False
        Me.XrInfoCaption2.StylePriority.UseFont = False
        Me.XrInfoCaption2.StylePriority.UseForeColor = False
        Me.XrInfoCaption2.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption2.Text = "العميل"
        Me.XrInfoCaption2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption2.Weight = 1.6R
        '
        'XrInfoCaption3
        '
        Me.XrInfoCaption3.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption3.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption3.Multiline = True
        Me.XrInfoCaption3.Name = "XrInfoCaption3"
        Me.XrInfoCaption3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption3.StylePriority.UseBackColor = False
        Me.XrInfoCaption3.StylePriority.UseBorderColor = False
        Me.XrInfoCaption3.StylePriority.UseBorders = False
        Me.XrInfoCaption3.StylePriority.UseFont = False
        Me.XrInfoCaption3.StylePriority.UseForeColor = False
        Me.XrInfoCaption3.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption3.Text = "الحالة"
        Me.XrInfoCaption3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption3.Weight = 0.9R
        '
        'XrInfoCaption4
        '
        Me.XrInfoCaption4.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption4.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption4.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption4.Multiline = True
        Me.XrInfoCaption4.Name = "XrInfoCaption4"
        Me.XrInfoCaption4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption4.StylePriority.UseBackColor = False
        Me.XrInfoCaption4.StylePriority.UseBorderColor = False
        Me.XrInfoCaption4.StylePriority.UseBorders = False
        Me.XrInfoCaption4.StylePriority.UseFont = False
        Me.XrInfoCaption4.StylePriority.UseForeColor = False
        Me.XrInfoCaption4.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption4.Text = "البداية - النهاية"
        Me.XrInfoCaption4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption4.Weight = 1.5R
        '
        'XrInfoCaption5
        '
        Me.XrInfoCaption5.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrInfoCaption5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCaption5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCaption5.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrInfoCaption5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCaption5.Multiline = True
        Me.XrInfoCaption5.Name = "XrInfoCaption5"
        Me.XrInfoCaption5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCaption5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCaption5.StylePriority.UseBackColor = False
        Me.XrInfoCaption5.StylePriority.UseBorderColor = False
        Me.XrInfoCaption5.StylePriority.UseBorders = False
        Me.XrInfoCaption5.StylePriority.UseFont = False
        Me.XrInfoCaption5.StylePriority.UseForeColor = False
        Me.XrInfoCaption5.StylePriority.UseTextAlignment = False
        Me.XrInfoCaption5.Text = "فترة الكشف"
        Me.XrInfoCaption5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCaption5.Weight = 1.5R
        '
        'XrInfoValues
        '
        Me.XrInfoValues.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrInfoProjectNo, Me.XrInfoProjectName, Me.XrInfoCustomer, Me.XrInfoState, Me.XrInfoDates, Me.XrInfoPeriod})
        Me.XrInfoValues.Name = "XrInfoValues"
        Me.XrInfoValues.Weight = 32.0R
        '
        'XrInfoProjectNo
        '
        Me.XrInfoProjectNo.BackColor = System.Drawing.Color.White
        Me.XrInfoProjectNo.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoProjectNo.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoProjectNo.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoProjectNo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoProjectNo.Multiline = True
        Me.XrInfoProjectNo.Name = "XrInfoProjectNo"
        Me.XrInfoProjectNo.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoProjectNo.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoProjectNo.StylePriority.UseBackColor = False
        Me.XrInfoProjectNo.StylePriority.UseBorderColor = False
        Me.XrInfoProjectNo.StylePriority.UseBorders = False
        Me.XrInfoProjectNo.StylePriority.UseFont = False
        Me.XrInfoProjectNo.StylePriority.UseForeColor = False
        Me.XrInfoProjectNo.StylePriority.UseTextAlignment = False
        Me.XrInfoProjectNo.Text = ""
        Me.XrInfoProjectNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoProjectNo.Weight = 0.9R
        '
        'XrInfoProjectName
        '
        Me.XrInfoProjectName.BackColor = System.Drawing.Color.White
        Me.XrInfoProjectName.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoProjectName.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoProjectName.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoProjectName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoProjectName.Multiline = True
        Me.XrInfoProjectName.Name = "XrInfoProjectName"
        Me.XrInfoProjectName.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoProjectName.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoProjectName.StylePriority.UseBackColor = False
        Me.XrInfoProjectName.StylePriority.UseBorderColor = False
        Me.XrInfoProjectName.StylePriority.UseBorders = False
        Me.XrInfoProjectName.StylePriority.UseFont = False
        Me.XrInfoProjectName.StylePriority.UseForeColor = False
        Me.XrInfoProjectName.StylePriority.UseTextAlignment = False
        Me.XrInfoProjectName.Text = ""
        Me.XrInfoProjectName.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoProjectName.Weight = 2.0R
        '
        'XrInfoCustomer
        '
        Me.XrInfoCustomer.BackColor = System.Drawing.Color.White
        Me.XrInfoCustomer.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoCustomer.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoCustomer.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoCustomer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoCustomer.Multiline = True
        Me.XrInfoCustomer.Name = "XrInfoCustomer"
        Me.XrInfoCustomer.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoCustomer.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoCustomer.StylePriority.UseBackColor = False
        Me.XrInfoCustomer.StylePriority.UseBorderColor = False
        Me.XrInfoCustomer.StylePriority.UseBorders = False
        Me.XrInfoCustomer.StylePriority.UseFont = False
        Me.XrInfoCustomer.StylePriority.UseForeColor = False
        Me.XrInfoCustomer.StylePriority.UseTextAlignment = False
        Me.XrInfoCustomer.Text = ""
        Me.XrInfoCustomer.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoCustomer.Weight = 1.6R
        '
        'XrInfoState
        '
        Me.XrInfoState.BackColor = System.Drawing.Color.White
        Me.XrInfoState.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoState.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoState.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoState.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoState.Multiline = True
        Me.XrInfoState.Name = "XrInfoState"
        Me.XrInfoState.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoState.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoState.StylePriority.UseBackColor = False
        Me.XrInfoState.StylePriority.UseBorderColor = False
        Me.XrInfoState.StylePriority.UseBorders = False
        Me.XrInfoState.StylePriority.UseFont = False
        Me.XrInfoState.StylePriority.UseForeColor = False
        Me.XrInfoState.StylePriority.UseTextAlignment = False
        Me.XrInfoState.Text = ""
        Me.XrInfoState.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoState.Weight = 0.9R
        '
        'XrInfoDates
        '
        Me.XrInfoDates.BackColor = System.Drawing.Color.White
        Me.XrInfoDates.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoDates.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoDates.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoDates.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoDates.Multiline = True
        Me.XrInfoDates.Name = "XrInfoDates"
        Me.XrInfoDates.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoDates.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoDates.StylePriority.UseBackColor = False
        Me.XrInfoDates.StylePriority.UseBorderColor = False
        Me.XrInfoDates.StylePriority.UseBorders = False
        Me.XrInfoDates.StylePriority.UseFont = False
        Me.XrInfoDates.StylePriority.UseForeColor = False
        Me.XrInfoDates.StylePriority.UseTextAlignment = False
        Me.XrInfoDates.Text = ""
        Me.XrInfoDates.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoDates.Weight = 1.5R
        '
        'XrInfoPeriod
        '
        Me.XrInfoPeriod.BackColor = System.Drawing.Color.White
        Me.XrInfoPeriod.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrInfoPeriod.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrInfoPeriod.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrInfoPeriod.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrInfoPeriod.Multiline = True
        Me.XrInfoPeriod.Name = "XrInfoPeriod"
        Me.XrInfoPeriod.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrInfoPeriod.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrInfoPeriod.StylePriority.UseBackColor = False
        Me.XrInfoPeriod.StylePriority.UseBorderColor = False
        Me.XrInfoPeriod.StylePriority.UseBorders = False
        Me.XrInfoPeriod.StylePriority.UseFont = False
        Me.XrInfoPeriod.StylePriority.UseForeColor = False
        Me.XrInfoPeriod.StylePriority.UseTextAlignment = False
        Me.XrInfoPeriod.Text = ""
        Me.XrInfoPeriod.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrInfoPeriod.Weight = 1.5R
        '
        'XrSummaryTitle
        '
        Me.XrSummaryTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.XrSummaryTitle.CanGrow = False
        Me.XrSummaryTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSummaryTitle.ForeColor = System.Drawing.Color.White
        Me.XrSummaryTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 178.0!)
        Me.XrSummaryTitle.Name = "XrSummaryTitle"
        Me.XrSummaryTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrSummaryTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSummaryTitle.SizeF = New System.Drawing.SizeF(767.0!, 22.0!)
        Me.XrSummaryTitle.StylePriority.UseBackColor = False
        Me.XrSummaryTitle.StylePriority.UseFont = False
        Me.XrSummaryTitle.StylePriority.UseForeColor = False
        Me.XrSummaryTitle.StylePriority.UseTextAlignment = False
        Me.XrSummaryTitle.Text = "الملخص"
        Me.XrSummaryTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrSummaryTable
        '
        Me.XrSummaryTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 200.0!)
        Me.XrSummaryTable.Name = "XrSummaryTable"
        Me.XrSummaryTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrSummaryLabels, Me.XrSummaryValues})
        Me.XrSummaryTable.SizeF = New System.Drawing.SizeF(767.0!, 54.0!)
        '
        'XrSummaryLabels
        '
        Me.XrSummaryLabels.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSummaryCaption0, Me.XrSummaryCaption1, Me.XrSummaryCaption2, Me.XrSummaryCaption3, Me.XrSummaryCaption4, Me.XrSummaryCaption5})
        Me.XrSummaryLabels.Name = "XrSummaryLabels"
        Me.XrSummaryLabels.Weight = 22.0R
        '
        'XrSummaryCaption0
        '
        Me.XrSummaryCaption0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSummaryCaption0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSummaryCaption0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSummaryCaption0.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSummaryCaption0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSummaryCaption0.Multiline = True
        Me.XrSummaryCaption0.Name = "XrSummaryCaption0"
        Me.XrSummaryCaption0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSummaryCaption0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSummaryCaption0.StylePriority.UseBackColor = False
        Me.XrSummaryCaption0.StylePriority.UseBorderColor = False
        Me.XrSummaryCaption0.StylePriority.UseBorders = False
        Me.XrSummaryCaption0.StylePriority.UseFont = False
        Me.XrSummaryCaption0.StylePriority.UseForeColor = False
        Me.XrSummaryCaption0.StylePriority.UseTextAlignment = False
        Me.XrSummaryCaption0.Text = "صافي الإيرادات"
        Me.XrSummaryCaption0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSummaryCaption0.Weight = 1.0R
        '
        'XrSummaryCaption1
        '
        Me.XrSummaryCaption1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSummaryCaption1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSummaryCaption1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSummaryCaption1.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSummaryCaption1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSummaryCaption1.Multiline = True
        Me.XrSummaryCaption1.Name = "XrSummaryCaption1"
        Me.XrSummaryCaption1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSummaryCaption1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSummaryCaption1.StylePriority.UseBackColor = False
        Me.XrSummaryCaption1.StylePriority.UseBorderColor = False
        Me.XrSummaryCaption1.StylePriority.UseBorders = False
        Me.XrSummaryCaption1.StylePriority.UseFont = False
        Me.XrSummaryCaption1.StylePriority.UseForeColor = False
        Me.XrSummaryCaption1.StylePriority.UseTextAlignment = False
        Me.XrSummaryCaption1.Text = "إجمالي التكلفة"
        Me.XrSummaryCaption1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSummaryCaption1.Weight = 1.0R
        '
        'XrSummaryCaption2
        '
        Me.XrSummaryCaption2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSummaryCaption2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSummaryCaption2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSummaryCaption2.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSummaryCaption2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSummaryCaption2.Multiline = True
        Me.XrSummaryCaption2.Name = "XrSummaryCaption2"
        Me.XrSummaryCaption2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSummaryCaption2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSummaryCaption2.StylePriority.UseBackColor = False
        Me.XrSummaryCaption2.StylePriority.UseBorderColor = False
        Me.XrSummaryCaption2.StylePriority.UseBorders = False
        Me.XrSummaryCaption2.StylePriority.UseFont = False
        Me.XrSummaryCaption2.StylePriority.UseForeColor = False
        Me.XrSummaryCaption2.StylePriority.UseTextAlignment = False
        Me.XrSummaryCaption2.Text = "صافي الربح"
        Me.XrSummaryCaption2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSummaryCaption2.Weight = 1.0R
        '
        'XrSummaryCaption3
        '
        Me.XrSummaryCaption3.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSummaryCaption3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSummaryCaption3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSummaryCaption3.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSummaryCaption3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSummaryCaption3.Multiline = True
        Me.XrSummaryCaption3.Name = "XrSummaryCaption3"
        Me.XrSummaryCaption3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSummaryCaption3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSummaryCaption3.StylePriority.UseBackColor = False
        Me.XrSummaryCaption3.StylePriority.UseBorderColor = False
        Me.XrSummaryCaption3.StylePriority.UseBorders = False
        Me.XrSummaryCaption3.StylePriority.UseFont = False
        Me.XrSummaryCaption3.StylePriority.UseForeColor = False
        Me.XrSummaryCaption3.StylePriority.UseTextAlignment = False
        Me.XrSummaryCaption3.Text = "هامش الربح"
        Me.XrSummaryCaption3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSummaryCaption3.Weight = 1.0R
        '
        'XrSummaryCaption4
        '
        Me.XrSummaryCaption4.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSummaryCaption4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSummaryCaption4.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSummaryCaption4.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSummaryCaption4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSummaryCaption4.Multiline = True
        Me.XrSummaryCaption4.Name = "XrSummaryCaption4"
        Me.XrSummaryCaption4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSummaryCaption4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSummaryCaption4.StylePriority.UseBackColor = False
        Me.XrSummaryCaption4.StylePriority.UseBorderColor = False
        Me.XrSummaryCaption4.StylePriority.UseBorders = False
        Me.XrSummaryCaption4.StylePriority.UseFont = False
        Me.XrSummaryCaption4.StylePriority.UseForeColor = False
        Me.XrSummaryCaption4.StylePriority.UseTextAlignment = False
        Me.XrSummaryCaption4.Text = "المقبوضات"
        Me.XrSummaryCaption4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSummaryCaption4.Weight = 1.0R
        '
        'XrSummaryCaption5
        '
        Me.XrSummaryCaption5.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSummaryCaption5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSummaryCaption5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSummaryCaption5.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSummaryCaption5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSummaryCaption5.Multiline = True
        Me.XrSummaryCaption5.Name = "XrSummaryCaption5"
        Me.XrSummaryCaption5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSummaryCaption5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSummaryCaption5.StylePriority.UseBackColor = False
        Me.XrSummaryCaption5.StylePriority.UseBorderColor = False
        Me.XrSummaryCaption5.StylePriority.UseBorders = False
        Me.XrSummaryCaption5.StylePriority.UseFont = False
        Me.XrSummaryCaption5.StylePriority.UseForeColor = False
        Me.XrSummaryCaption5.StylePriority.UseTextAlignment = False
        Me.XrSummaryCaption5.Text = "المدفوعات"
        Me.XrSummaryCaption5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSummaryCaption5.Weight = 1.0R
        '
        'XrSummaryValues
        '
        Me.XrSummaryValues.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSumRevenue, Me.XrSumCost, Me.XrSumProfit, Me.XrSumMargin, Me.XrSumReceipts, Me.XrSumPayments})
        Me.XrSummaryValues.Name = "XrSummaryValues"
        Me.XrSummaryValues.Weight = 32.0R
        '
        'XrSumRevenue
        '
        Me.XrSumRevenue.BackColor = System.Drawing.Color.White
        Me.XrSumRevenue.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSumRevenue.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSumRevenue.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSumRevenue.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSumRevenue.Multiline = True
        Me.XrSumRevenue.Name = "XrSumRevenue"
        Me.XrSumRevenue.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSumRevenue.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSumRevenue.StylePriority.UseBackColor = False
        Me.XrSumRevenue.StylePriority.UseBorderColor = False
        Me.XrSumRevenue.StylePriority.UseBorders = False
        Me.XrSumRevenue.StylePriority.UseFont = False
        Me.XrSumRevenue.StylePriority.UseForeColor = False
        Me.XrSumRevenue.StylePriority.UseTextAlignment = False
        Me.XrSumRevenue.Text = ""
        Me.XrSumRevenue.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSumRevenue.Weight = 1.0R
        '
        'XrSumCost
        '
        Me.XrSumCost.BackColor = System.Drawing.Color.White
        Me.XrSumCost.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSumCost.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSumCost.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSumCost.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSumCost.Multiline = True
        Me.XrSumCost.Name = "XrSumCost"
        Me.XrSumCost.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSumCost.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSumCost.StylePriority.UseBackColor = False
        Me.XrSumCost.StylePriority.UseBorderColor = False
        Me.XrSumCost.StylePriority.UseBorders = False
        Me.XrSumCost.StylePriority.UseFont = False
        Me.XrSumCost.StylePriority.UseForeColor = False
        Me.XrSumCost.StylePriority.UseTextAlignment = False
        Me.XrSumCost.Text = ""
        Me.XrSumCost.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSumCost.Weight = 1.0R
        '
        'XrSumProfit
        '
        Me.XrSumProfit.BackColor = System.Drawing.Color.White
        Me.XrSumProfit.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSumProfit.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSumProfit.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSumProfit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSumProfit.Multiline = True
        Me.XrSumProfit.Name = "XrSumProfit"
        Me.XrSumProfit.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSumProfit.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSumProfit.StylePriority.UseBackColor = False
        Me.XrSumProfit.StylePriority.UseBorderColor = False
        Me.XrSumProfit.StylePriority.UseBorders = False
        Me.XrSumProfit.StylePriority.UseFont = False
        Me.XrSumProfit.StylePriority.UseForeColor = False
        Me.XrSumProfit.StylePriority.UseTextAlignment = False
        Me.XrSumProfit.Text = ""
        Me.XrSumProfit.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSumProfit.Weight = 1.0R
        '
        'XrSumMargin
        '
        Me.XrSumMargin.BackColor = System.Drawing.Color.White
        Me.XrSumMargin.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSumMargin.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSumMargin.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSumMargin.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSumMargin.Multiline = True
        Me.XrSumMargin.Name = "XrSumMargin"
        Me.XrSumMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSumMargin.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSumMargin.StylePriority.UseBackColor = False
        Me.XrSumMargin.StylePriority.UseBorderColor = False
        Me.XrSumMargin.StylePriority.UseBorders = False
        Me.XrSumMargin.StylePriority.UseFont = False
        Me.XrSumMargin.StylePriority.UseForeColor = False
        Me.XrSumMargin.StylePriority.UseTextAlignment = False
        Me.XrSumMargin.Text = ""
        Me.XrSumMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSumMargin.Weight = 1.0R
        '
        'XrSumReceipts
        '
        Me.XrSumReceipts.BackColor = System.Drawing.Color.White
        Me.XrSumReceipts.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSumReceipts.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSumReceipts.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSumReceipts.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSumReceipts.Multiline = True
        Me.XrSumReceipts.Name = "XrSumReceipts"
        Me.XrSumReceipts.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSumReceipts.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSumReceipts.StylePriority.UseBackColor = False
        Me.XrSumReceipts.StylePriority.UseBorderColor = False
        Me.XrSumReceipts.StylePriority.UseBorders = False
        Me.XrSumReceipts.StylePriority.UseFont = False
        Me.XrSumReceipts.StylePriority.UseForeColor = False
        Me.XrSumReceipts.StylePriority.UseTextAlignment = False
        Me.XrSumReceipts.Text = ""
        Me.XrSumReceipts.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSumReceipts.Weight = 1.0R
        '
        'XrSumPayments
        '
        Me.XrSumPayments.BackColor = System.Drawing.Color.White
        Me.XrSumPayments.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSumPayments.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrSumPayments.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSumPayments.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSumPayments.Multiline = True
        Me.XrSumPayments.Name = "XrSumPayments"
        Me.XrSumPayments.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSumPayments.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSumPayments.StylePriority.UseBackColor = False
        Me.XrSumPayments.StylePriority.UseBorderColor = False
        Me.XrSumPayments.StylePriority.UseBorders = False
        Me.XrSumPayments.StylePriority.UseFont = False
        Me.XrSumPayments.StylePriority.UseForeColor = False
        Me.XrSumPayments.StylePriority.UseTextAlignment = False
        Me.XrSumPayments.Text = ""
        Me.XrSumPayments.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSumPayments.Weight = 1.0R
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrSectionTitle})
        Me.GroupHeader1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("SectionTitle", DevExpress.XtraReports.UI.XRColumnSortOrder.None)})
        Me.GroupHeader1.HeightF = 34.0!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatEveryPage = True
        '
        'XrSectionTitle
        '
        Me.XrSectionTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.XrSectionTitle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(36, Byte), Integer), CType(CType(86, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.XrSectionTitle.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.XrSectionTitle.BorderWidth = 1.0!
        Me.XrSectionTitle.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SectionTitle]")})
        Me.XrSectionTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSectionTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSectionTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 6.0!)
        Me.XrSectionTitle.Name = "XrSectionTitle"
        Me.XrSectionTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.XrSectionTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSectionTitle.SizeF = New System.Drawing.SizeF(767.0!, 24.0!)
        Me.XrSectionTitle.StylePriority.UseBackColor = False
        Me.XrSectionTitle.StylePriority.UseFont = False
        Me.XrSectionTitle.StylePriority.UseTextAlignment = False
        Me.XrSectionTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrDataTable})
        Me.Detail.HeightF = 26.0!
        Me.Detail.Name = "Detail"
        '
        'XrDataTable
        '
        Me.XrDataTable.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrDataTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.XrDataTable.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.5!)
        Me.XrDataTable.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrDataTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrDataTable.Name = "XrDataTable"
        Me.XrDataTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrDataRow})
        Me.XrDataTable.SizeF = New System.Drawing.SizeF(767.0!, 26.0!)
        Me.XrDataTable.StylePriority.UseBorders = False
        Me.XrDataTable.StylePriority.UseFont = False
        Me.XrDataTable.StylePriority.UseTextAlignment = False
        Me.XrDataTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrDataRow
        '
        Me.XrDataRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrCell0, Me.XrCell1, Me.XrCell2, Me.XrCell3, Me.XrCell4, Me.XrCell5, Me.XrCell6, Me.XrCell7})
        Me.XrDataRow.Name = "XrDataRow"
        Me.XrDataRow.Weight = 1.0R
        '
        'XrCell0
        '
        Me.XrCell0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C0]")})
        Me.XrCell0.Multiline = True
        Me.XrCell0.Name = "XrCell0"
        Me.XrCell0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell0.StylePriority.UseTextAlignment = False
        Me.XrCell0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell0.Weight = 2.2R
        '
        'XrCell1
        '
        Me.XrCell1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C1]")})
        Me.XrCell1.Multiline = True
        Me.XrCell1.Name = "XrCell1"
        Me.XrCell1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell1.StylePriority.UseTextAlignment = False
        Me.XrCell1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell1.Weight = 1.0R
        '
        'XrCell2
        '
        Me.XrCell2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C2]")})
        Me.XrCell2.Multiline = True
        Me.XrCell2.Name = "XrCell2"
        Me.XrCell2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell2.StylePriority.UseTextAlignment = False
        Me.XrCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell2.Weight = 1.0R
        '
        'XrCell3
        '
        Me.XrCell3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C3]")})
        Me.XrCell3.Multiline = True
        Me.XrCell3.Name = "XrCell3"
        Me.XrCell3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell3.StylePriority.UseTextAlignment = False
        Me.XrCell3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell3.Weight = 1.0R
        '
        'XrCell4
        '
        Me.XrCell4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C4]")})
        Me.XrCell4.Multiline = True
        Me.XrCell4.Name = "XrCell4"
        Me.XrCell4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell4.StylePriority.UseTextAlignment = False
        Me.XrCell4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell4.Weight = 1.0R
        '
        'XrCell5
        '
        Me.XrCell5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C5]")})
        Me.XrCell5.Multiline = True
        Me.XrCell5.Name = "XrCell5"
        Me.XrCell5.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell5.StylePriority.UseTextAlignment = False
        Me.XrCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell5.Weight = 1.0R
        '
        'XrCell6
        '
        Me.XrCell6.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C6]")})
        Me.XrCell6.Multiline = True
        Me.XrCell6.Name = "XrCell6"
        Me.XrCell6.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell6.StylePriority.UseTextAlignment = False
        Me.XrCell6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell6.Weight = 1.0R
        '
        'XrCell7
        '
        Me.XrCell7.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[C7]")})
        Me.XrCell7.Multiline = True
        Me.XrCell7.Name = "XrCell7"
        Me.XrCell7.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrCell7.StylePriority.UseTextAlignment = False
        Me.XrCell7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrCell7.Weight = 1.0R
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrNote, Me.XrSignTable, Me.XrPrintedBy})
        Me.ReportFooter.HeightF = 150.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrNote
        '
        Me.XrNote.CanGrow = False
        Me.XrNote.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.XrNote.ForeColor = System.Drawing.Color.FromArgb(CType(CType(85, Byte), Integer), CType(CType(98, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.XrNote.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.0!)
        Me.XrNote.Multiline = True
        Me.XrNote.Name = "XrNote"
        Me.XrNote.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrNote.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrNote.SizeF = New System.Drawing.SizeF(767.0!, 34.0!)
        Me.XrNote.StylePriority.UseFont = False
        Me.XrNote.StylePriority.UseForeColor = False
        Me.XrNote.StylePriority.UseTextAlignment = False
        Me.XrNote.Text = "الإيرادات والتكلفة من الفواتير المعتمدة الموسومة بالمشروع، والمصروفات من حسابات المصروفات في القيود الموسومة. المشتريات تدخل المخزون فلا تُحتسب في الربح إلا عند بيعها أو صرفها للمشروع."
        Me.XrNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrSignTable
        '
        Me.XrSignTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 54.0!)
        Me.XrSignTable.Name = "XrSignTable"
        Me.XrSignTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrSignSpace, Me.XrSignCaptions})
        Me.XrSignTable.SizeF = New System.Drawing.SizeF(767.0!, 66.0!)
        '
        'XrSignSpace
        '
        Me.XrSignSpace.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSignSpace0, Me.XrSignSpace1, Me.XrSignSpace2, Me.XrSignSpace3, Me.XrSignSpace4})
        Me.XrSignSpace.Name = "XrSignSpace"
        Me.XrSignSpace.Weight = 40.0R
        '
        'XrSignSpace0
        '
        Me.XrSignSpace0.BackColor = System.Drawing.Color.White
        Me.XrSignSpace0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace0.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace0.Multiline = True
        Me.XrSignSpace0.Name = "XrSignSpace0"
        Me.XrSignSpace0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace0.StylePriority.UseBackColor = False
        Me.XrSignSpace0.StylePriority.UseBorderColor = False
        Me.XrSignSpace0.StylePriority.UseBorders = False
        Me.XrSignSpace0.StylePriority.UseFont = False
        Me.XrSignSpace0.StylePriority.UseForeColor = False
        Me.XrSignSpace0.StylePriority.UseTextAlignment = False
        Me.XrSignSpace0.Text = ""
        Me.XrSignSpace0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace0.Weight = 1.0R
        '
        'XrSignSpace1
        '
        Me.XrSignSpace1.BackColor = System.Drawing.Color.White
        Me.XrSignSpace1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace1.Multiline = True
        Me.XrSignSpace1.Name = "XrSignSpace1"
        Me.XrSignSpace1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace1.StylePriority.UseBackColor = False
        Me.XrSignSpace1.StylePriority.UseBorderColor = False
        Me.XrSignSpace1.StylePriority.UseBorders = False
        Me.XrSignSpace1.StylePriority.UseFont = False
        Me.XrSignSpace1.StylePriority.UseForeColor = False
        Me.XrSignSpace1.StylePriority.UseTextAlignment = False
        Me.XrSignSpace1.Text = ""
        Me.XrSignSpace1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace1.Weight = 0.2R
        '
        'XrSignSpace2
        '
        Me.XrSignSpace2.BackColor = System.Drawing.Color.White
        Me.XrSignSpace2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace2.Multiline = True
        Me.XrSignSpace2.Name = "XrSignSpace2"
        Me.XrSignSpace2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace2.StylePriority.UseBackColor = False
        Me.XrSignSpace2.StylePriority.UseBorderColor = False
        Me.XrSignSpace2.StylePriority.UseBorders = False
        Me.XrSignSpace2.StylePriority.UseFont = False
        Me.XrSignSpace2.StylePriority.UseForeColor = False
        Me.XrSignSpace2.StylePriority.UseTextAlignment = False
        Me.XrSignSpace2.Text = ""
        Me.XrSignSpace2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace2.Weight = 1.0R
        '
        'XrSignSpace3
        '
        Me.XrSignSpace3.BackColor = System.Drawing.Color.White
        Me.XrSignSpace3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace3.Multiline = True
        Me.XrSignSpace3.Name = "XrSignSpace3"
        Me.XrSignSpace3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace3.StylePriority.UseBackColor = False
        Me.XrSignSpace3.StylePriority.UseBorderColor = False
        Me.XrSignSpace3.StylePriority.UseBorders = False
        Me.XrSignSpace3.StylePriority.UseFont = False
        Me.XrSignSpace3.StylePriority.UseForeColor = False
        Me.XrSignSpace3.StylePriority.UseTextAlignment = False
        Me.XrSignSpace3.Text = ""
        Me.XrSignSpace3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace3.Weight = 0.2R
        '
        'XrSignSpace4
        '
        Me.XrSignSpace4.BackColor = System.Drawing.Color.White
        Me.XrSignSpace4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.XrSignSpace4.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignSpace4.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.XrSignSpace4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignSpace4.Multiline = True
        Me.XrSignSpace4.Name = "XrSignSpace4"
        Me.XrSignSpace4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignSpace4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignSpace4.StylePriority.UseBackColor = False
        Me.XrSignSpace4.StylePriority.UseBorderColor = False
        Me.XrSignSpace4.StylePriority.UseBorders = False
        Me.XrSignSpace4.StylePriority.UseFont = False
        Me.XrSignSpace4.StylePriority.UseForeColor = False
        Me.XrSignSpace4.StylePriority.UseTextAlignment = False
        Me.XrSignSpace4.Text = ""
        Me.XrSignSpace4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignSpace4.Weight = 1.0R
        '
        'XrSignCaptions
        '
        Me.XrSignCaptions.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrSignCaption0, Me.XrSignCaption1, Me.XrSignCaption2, Me.XrSignCaption3, Me.XrSignCaption4})
        Me.XrSignCaptions.Name = "XrSignCaptions"
        Me.XrSignCaptions.Weight = 26.0R
        '
        'XrSignCaption0
        '
        Me.XrSignCaption0.BackColor = System.Drawing.Color.White
        Me.XrSignCaption0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption0.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.XrSignCaption0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption0.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption0.Multiline = True
        Me.XrSignCaption0.Name = "XrSignCaption0"
        Me.XrSignCaption0.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption0.StylePriority.UseBackColor = False
        Me.XrSignCaption0.StylePriority.UseBorderColor = False
        Me.XrSignCaption0.StylePriority.UseBorders = False
        Me.XrSignCaption0.StylePriority.UseFont = False
        Me.XrSignCaption0.StylePriority.UseForeColor = False
        Me.XrSignCaption0.StylePriority.UseTextAlignment = False
        Me.XrSignCaption0.Text = "المحاسب"
        Me.XrSignCaption0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption0.Weight = 1.0R
        '
        'XrSignCaption1
        '
        Me.XrSignCaption1.BackColor = System.Drawing.Color.White
        Me.XrSignCaption1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignCaption1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption1.Multiline = True
        Me.XrSignCaption1.Name = "XrSignCaption1"
        Me.XrSignCaption1.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption1.StylePriority.UseBackColor = False
        Me.XrSignCaption1.StylePriority.UseBorderColor = False
        Me.XrSignCaption1.StylePriority.UseBorders = False
        Me.XrSignCaption1.StylePriority.UseFont = False
        Me.XrSignCaption1.StylePriority.UseForeColor = False
        Me.XrSignCaption1.StylePriority.UseTextAlignment = False
        Me.XrSignCaption1.Text = ""
        Me.XrSignCaption1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption1.Weight = 0.2R
        '
        'XrSignCaption2
        '
        Me.XrSignCaption2.BackColor = System.Drawing.Color.White
        Me.XrSignCaption2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption2.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.XrSignCaption2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption2.Multiline = True
        Me.XrSignCaption2.Name = "XrSignCaption2"
        Me.XrSignCaption2.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption2.StylePriority.UseBackColor = False
        Me.XrSignCaption2.StylePriority.UseBorderColor = False
        Me.XrSignCaption2.StylePriority.UseBorders = False
        Me.XrSignCaption2.StylePriority.UseFont = False
        Me.XrSignCaption2.StylePriority.UseForeColor = False
        Me.XrSignCaption2.StylePriority.UseTextAlignment = False
        Me.XrSignCaption2.Text = "مدير المشروع"
        Me.XrSignCaption2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption2.Weight = 1.0R
        '
        'XrSignCaption3
        '
        Me.XrSignCaption3.BackColor = System.Drawing.Color.White
        Me.XrSignCaption3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrSignCaption3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption3.Multiline = True
        Me.XrSignCaption3.Name = "XrSignCaption3"
        Me.XrSignCaption3.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption3.StylePriority.UseBackColor = False
        Me.XrSignCaption3.StylePriority.UseBorderColor = False
        Me.XrSignCaption3.StylePriority.UseBorders = False
        Me.XrSignCaption3.StylePriority.UseFont = False
        Me.XrSignCaption3.StylePriority.UseForeColor = False
        Me.XrSignCaption3.StylePriority.UseTextAlignment = False
        Me.XrSignCaption3.Text = ""
        Me.XrSignCaption3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption3.Weight = 0.2R
        '
        'XrSignCaption4
        '
        Me.XrSignCaption4.BackColor = System.Drawing.Color.White
        Me.XrSignCaption4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption4.Borders = DevExpress.XtraPrinting.BorderSide.Top
        Me.XrSignCaption4.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrSignCaption4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(25, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.XrSignCaption4.Multiline = True
        Me.XrSignCaption4.Name = "XrSignCaption4"
        Me.XrSignCaption4.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0!)
        Me.XrSignCaption4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrSignCaption4.StylePriority.UseBackColor = False
        Me.XrSignCaption4.StylePriority.UseBorderColor = False
        Me.XrSignCaption4.StylePriority.UseBorders = False
        Me.XrSignCaption4.StylePriority.UseFont = False
        Me.XrSignCaption4.StylePriority.UseForeColor = False
        Me.XrSignCaption4.StylePriority.UseTextAlignment = False
        Me.XrSignCaption4.Text = "الإدارة"
        Me.XrSignCaption4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrSignCaption4.Weight = 1.0R
        '
        'XrPrintedBy
        '
        Me.XrPrintedBy.CanGrow = False
        Me.XrPrintedBy.Font = New DevExpress.Drawing.DXFont("Tahoma", 7.5!)
        Me.XrPrintedBy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(85, Byte), Integer), CType(CType(98, Byte), Integer), CType(CType(105, Byte), Integer))
        Me.XrPrintedBy.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 128.0!)
        Me.XrPrintedBy.Name = "XrPrintedBy"
        Me.XrPrintedBy.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPrintedBy.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.XrPrintedBy.SizeF = New System.Drawing.SizeF(767.0!, 16.0!)
        Me.XrPrintedBy.StylePriority.UseFont = False
        Me.XrPrintedBy.StylePriority.UseForeColor = False
        Me.XrPrintedBy.StylePriority.UseTextAlignment = False
        Me.XrPrintedBy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'RptProjectStatement
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.GroupHeader1, Me.Detail, Me.ReportFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.Landscape = False
        Me.Margins = New DevExpress.Drawing.DXMargins(30.0!, 30.0!, 30.0!, 30.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        CType(Me.XrInfoTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrSummaryTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrDataTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrSignTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents XrLogo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrFacilityName As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrFacilitySubtitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrFacilityAddress As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrInfoTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrInfoLabels As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrInfoCaption0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoCaption1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoCaption2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoCaption3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoCaption4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoCaption5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoValues As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrInfoProjectNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoProjectName As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoCustomer As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoState As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoDates As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrInfoPeriod As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSummaryTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrSummaryTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrSummaryLabels As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrSummaryCaption0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSummaryCaption1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSummaryCaption2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSummaryCaption3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSummaryCaption4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSummaryCaption5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSummaryValues As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrSumRevenue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumCost As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumProfit As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumMargin As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumReceipts As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSumPayments As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrSectionTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrDataTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrDataRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrCell0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrNote As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrSignTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrSignSpace As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrSignSpace0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignSpace1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignSpace2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignSpace3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignSpace4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaptions As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrSignCaption0 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrSignCaption4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPrintedBy As DevExpress.XtraReports.UI.XRLabel
End Class
