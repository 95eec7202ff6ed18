<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptMezanAlmoraja
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim XrSummary1 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary2 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary3 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary4 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary5 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary6 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary7 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary8 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary9 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary10 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary11 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrSummary12 As DevExpress.XtraReports.UI.XRSummary = New DevExpress.XtraReports.UI.XRSummary()
        Dim XrWatermark1 As DevExpress.XtraReports.UI.XRWatermark = New DevExpress.XtraReports.UI.XRWatermark()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrLabel5 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.XrTable4 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow4 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell40 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell23 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell25 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell26 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTable2 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell13 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell16 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell8 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrTable3 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell17 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell33 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_sum_ma1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_sum_da1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_sum_ma = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_sum_da = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_sum_ma2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_sum_da2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.Titel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.XrLabel6 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.sum_ma = New DevExpress.XtraReports.UI.CalculatedField()
        Me.sum_ma1 = New DevExpress.XtraReports.UI.CalculatedField()
        Me.sum_da1 = New DevExpress.XtraReports.UI.CalculatedField()
        Me.sum_da = New DevExpress.XtraReports.UI.CalculatedField()
        Me.mezan_Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_ma1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_da1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_ma = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_da = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_ma2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_da2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.mezan_group = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.XrTable5 = New DevExpress.XtraReports.UI.XRTable()
        Me.RowDetails = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell28 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell29 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_ma1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_da1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_ma = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_da = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_ma2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Xr_sum_da2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GroupHeaderBand1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.sum_ma2 = New DevExpress.XtraReports.UI.CalculatedField()
        Me.sum_da2 = New DevExpress.XtraReports.UI.CalculatedField()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FromDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ToDate = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.XrTable4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 25.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 50.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.Detail.HeightF = 0.0!
        Me.Detail.Name = "Detail"
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel5, Me.XrLabel4, Me.XrLabel3, Me.XrLabel2, Me.XrLabel1})
        Me.ReportHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.ReportHeader.HeightF = 104.708!
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.StylePriority.UseFont = false
        '
        'XrLabel5
        '
        Me.XrLabel5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ToDate")})
        Me.XrLabel5.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel5.LocationFloat = New DevExpress.Utils.PointFloat(623.3225!, 70.24969!)
        Me.XrLabel5.Multiline = True
        Me.XrLabel5.Name = "XrLabel5"
        Me.XrLabel5.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel5.SizeF = New System.Drawing.SizeF(116.5535!, 23.00003!)
        Me.XrLabel5.StylePriority.UseFont = false
        Me.XrLabel5.StylePriority.UseTextAlignment = false
        Me.XrLabel5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabel5.TextFormatString = "{0:dd-MM-yyyy}"
        '
        'XrLabel4
        '
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FromDate")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(446.7572!, 70.24969!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(116.5535!, 23.00003!)
        Me.XrLabel4.StylePriority.UseFont = false
        Me.XrLabel4.StylePriority.UseTextAlignment = false
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrLabel4.TextFormatString = "{0:dd-MM-yyyy}"
        '
        'XrLabel3
        '
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(563.5605!, 70.24969!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "XrLabel3"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(59.76187!, 23.00003!)
        Me.XrLabel3.StylePriority.UseFont = false
        Me.XrLabel3.StylePriority.UseTextAlignment = false
        Me.XrLabel3.Text = "إلـي :"
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel2
        '
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(339.8287!, 70.24969!)
        Me.XrLabel2.Multiline = True
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(106.9285!, 23.00003!)
        Me.XrLabel2.StylePriority.UseFont = false
        Me.XrLabel2.StylePriority.UseTextAlignment = false
        Me.XrLabel2.Text = "عـن الـفـتـرة مـن :"
        Me.XrLabel2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrLabel1
        '
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Titel")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 18.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.520895!, 10.00001!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(1068.708!, 38.62502!)
        Me.XrLabel1.StylePriority.UseFont = false
        Me.XrLabel1.StylePriority.UseTextAlignment = false
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable4, Me.XrTable2, Me.XrLine2})
        Me.PageHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.PageHeader.HeightF = 72.54183!
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.StylePriority.UseFont = false
        '
        'XrTable4
        '
        Me.XrTable4.LocationFloat = New DevExpress.Utils.PointFloat(0.02075195!, 0.0!)
        Me.XrTable4.Name = "XrTable4"
        Me.XrTable4.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow4})
        Me.XrTable4.SizeF = New System.Drawing.SizeF(1071.979!, 30.0!)
        Me.XrTable4.StylePriority.UseFont = false
        Me.XrTable4.StylePriority.UseTextAlignment = false
        Me.XrTable4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrTableRow4
        '
        Me.XrTableRow4.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableRow4.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.XrTableRow4.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell40, Me.XrTableCell23, Me.XrTableCell25, Me.XrTableCell26})
        Me.XrTableRow4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        Me.XrTableRow4.Name = "XrTableRow4"
        Me.XrTableRow4.StylePriority.UseBackColor = false
        Me.XrTableRow4.StylePriority.UseBorders = false
        Me.XrTableRow4.StylePriority.UseFont = false
        Me.XrTableRow4.Weight = 13.800001723630253R
        '
        'XrTableCell40
        '
        Me.XrTableCell40.Multiline = True
        Me.XrTableCell40.Name = "XrTableCell40"
        Me.XrTableCell40.StylePriority.UseTextAlignment = false
        Me.XrTableCell40.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell40.Weight = 0.782714796969423R
        '
        'XrTableCell23
        '
        Me.XrTableCell23.Multiline = True
        Me.XrTableCell23.Name = "XrTableCell23"
        Me.XrTableCell23.StylePriority.UseTextAlignment = false
        Me.XrTableCell23.Text = "رصـيـد الـبـدايـة"
        Me.XrTableCell23.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell23.Weight = 0.63132940638509902R
        '
        'XrTableCell25
        '
        Me.XrTableCell25.Multiline = True
        Me.XrTableCell25.Name = "XrTableCell25"
        Me.XrTableCell25.StylePriority.UseTextAlignment = false
        Me.XrTableCell25.Text = "الـحـركـة خـلال الـفـتـرة"
        Me.XrTableCell25.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell25.Weight = 0.71414875890373543R
        '
        'XrTableCell26
        '
        Me.XrTableCell26.Multiline = True
        Me.XrTableCell26.Name = "XrTableCell26"
        Me.XrTableCell26.StylePriority.UseTextAlignment = false
        Me.XrTableCell26.Text = "الـرصـيـد الـنـهائـي"
        Me.XrTableCell26.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell26.Weight = 0.68718393022671202R
        '
        'XrTable2
        '
        Me.XrTable2.LocationFloat = New DevExpress.Utils.PointFloat(0.02075195!, 30.54183!)
        Me.XrTable2.Name = "XrTable2"
        Me.XrTable2.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow2})
        Me.XrTable2.SizeF = New System.Drawing.SizeF(1071.979!, 30.0!)
        Me.XrTable2.StylePriority.UseFont = false
        Me.XrTable2.StylePriority.UseTextAlignment = false
        Me.XrTable2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'XrTableRow2
        '
        Me.XrTableRow2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell12, Me.XrTableCell13, Me.XrTableCell14, Me.XrTableCell1, Me.XrTableCell16, Me.XrTableCell15, Me.XrTableCell8, Me.XrTableCell7})
        Me.XrTableRow2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        Me.XrTableRow2.Name = "XrTableRow2"
        Me.XrTableRow2.StylePriority.UseBackColor = false
        Me.XrTableRow2.StylePriority.UseFont = false
        Me.XrTableRow2.Weight = 13.800001723630253R
        '
        'XrTableCell12
        '
        Me.XrTableCell12.Multiline = True
        Me.XrTableCell12.Name = "XrTableCell12"
        Me.XrTableCell12.StylePriority.UseTextAlignment = false
        Me.XrTableCell12.Text = "رقم الحساب"
        Me.XrTableCell12.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell12.Weight = 0.32009639521397826R
        '
        'XrTableCell13
        '
        Me.XrTableCell13.Multiline = True
        Me.XrTableCell13.Name = "XrTableCell13"
        Me.XrTableCell13.StylePriority.UseTextAlignment = false
        Me.XrTableCell13.Text = "اسم الحساب"
        Me.XrTableCell13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell13.Weight = 0.55513414973456045R
        '
        'XrTableCell14
        '
        Me.XrTableCell14.Multiline = True
        Me.XrTableCell14.Name = "XrTableCell14"
        Me.XrTableCell14.StylePriority.UseTextAlignment = false
        Me.XrTableCell14.Text = "مـديـن"
        Me.XrTableCell14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell14.Weight = 0.34226905685110287R
        '
        'XrTableCell1
        '
        Me.XrTableCell1.Multiline = True
        Me.XrTableCell1.Name = "XrTableCell1"
        Me.XrTableCell1.StylePriority.UseTextAlignment = false
        Me.XrTableCell1.Text = "دائـن"
        Me.XrTableCell1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell1.Weight = 0.36429041881626395R
        '
        'XrTableCell16
        '
        Me.XrTableCell16.Multiline = True
        Me.XrTableCell16.Name = "XrTableCell16"
        Me.XrTableCell16.StylePriority.UseTextAlignment = false
        Me.XrTableCell16.Text = "مـديـن"
        Me.XrTableCell16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell16.Weight = 0.39962406750969901R
        '
        'XrTableCell15
        '
        Me.XrTableCell15.Multiline = True
        Me.XrTableCell15.Name = "XrTableCell15"
        Me.XrTableCell15.StylePriority.UseTextAlignment = false
        Me.XrTableCell15.Text = "دائـن"
        Me.XrTableCell15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell15.Weight = 0.399624067509699R
        '
        'XrTableCell8
        '
        Me.XrTableCell8.Multiline = True
        Me.XrTableCell8.Name = "XrTableCell8"
        Me.XrTableCell8.StylePriority.UseTextAlignment = false
        Me.XrTableCell8.Text = "مـديـن"
        Me.XrTableCell8.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell8.Weight = 0.399624067509699R
        '
        'XrTableCell7
        '
        Me.XrTableCell7.Multiline = True
        Me.XrTableCell7.Name = "XrTableCell7"
        Me.XrTableCell7.StylePriority.UseTextAlignment = false
        Me.XrTableCell7.Text = "دائـن"
        Me.XrTableCell7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell7.Weight = 0.37020058112379395R
        '
        'XrLine2
        '
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(9.750015!, 60.54183!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(1050.0!, 8.0!)
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable3, Me.XrLine1})
        Me.ReportFooter.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.ReportFooter.HeightF = 64.06561!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.StylePriority.UseFont = false
        '
        'XrTable3
        '
        Me.XrTable3.LocationFloat = New DevExpress.Utils.PointFloat(0.2707901!, 8.0!)
        Me.XrTable3.Name = "XrTable3"
        Me.XrTable3.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow3})
        Me.XrTable3.SizeF = New System.Drawing.SizeF(1071.729!, 30.0!)
        '
        'XrTableRow3
        '
        Me.XrTableRow3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell17, Me.XrTableCell33, Me.Xr_sum_sum_ma1, Me.Xr_sum_sum_da1, Me.Xr_sum_sum_ma, Me.Xr_sum_sum_da, Me.Xr_sum_sum_ma2, Me.Xr_sum_sum_da2})
        Me.XrTableRow3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        Me.XrTableRow3.Name = "XrTableRow3"
        Me.XrTableRow3.OddStyleName = "XrControlStyle1"
        Me.XrTableRow3.StylePriority.UseBackColor = false
        Me.XrTableRow3.StylePriority.UseFont = false
        Me.XrTableRow3.Weight = 13.799999999999999R
        '
        'XrTableCell17
        '
        Me.XrTableCell17.Multiline = True
        Me.XrTableCell17.Name = "XrTableCell17"
        Me.XrTableCell17.StylePriority.UseTextAlignment = false
        Me.XrTableCell17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell17.Weight = 0.26125194274206975R
        '
        'XrTableCell33
        '
        Me.XrTableCell33.Multiline = True
        Me.XrTableCell33.Name = "XrTableCell33"
        Me.XrTableCell33.StylePriority.UseTextAlignment = false
        Me.XrTableCell33.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell33.Weight = 0.45308288177143907R
        '
        'Xr_sum_sum_ma1
        '
        Me.Xr_sum_sum_ma1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([ma1])")})
        Me.Xr_sum_sum_ma1.Multiline = True
        Me.Xr_sum_sum_ma1.Name = "Xr_sum_sum_ma1"
        Me.Xr_sum_sum_ma1.StylePriority.UseTextAlignment = false
        XrSummary1.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.Xr_sum_sum_ma1.Summary = XrSummary1
        Me.Xr_sum_sum_ma1.Text = "XrTableCell6"
        Me.Xr_sum_sum_ma1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_sum_ma1.Weight = 0.27934914715621667R
        '
        'Xr_sum_sum_da1
        '
        Me.Xr_sum_sum_da1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([da1])")})
        Me.Xr_sum_sum_da1.Multiline = True
        Me.Xr_sum_sum_da1.Name = "Xr_sum_sum_da1"
        Me.Xr_sum_sum_da1.StylePriority.UseTextAlignment = false
        XrSummary2.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.Xr_sum_sum_da1.Summary = XrSummary2
        Me.Xr_sum_sum_da1.Text = "XrTableCell22"
        Me.Xr_sum_sum_da1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_sum_da1.Weight = 0.2973221718781432R
        '
        'Xr_sum_sum_ma
        '
        Me.Xr_sum_sum_ma.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([ma])")})
        Me.Xr_sum_sum_ma.Multiline = True
        Me.Xr_sum_sum_ma.Name = "Xr_sum_sum_ma"
        Me.Xr_sum_sum_ma.StylePriority.UseTextAlignment = false
        XrSummary3.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.Xr_sum_sum_ma.Summary = XrSummary3
        Me.Xr_sum_sum_ma.Text = "XrTableCell20"
        Me.Xr_sum_sum_ma.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_sum_ma.Weight = 0.3261603228404521R
        '
        'Xr_sum_sum_da
        '
        Me.Xr_sum_sum_da.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([da])")})
        Me.Xr_sum_sum_da.Multiline = True
        Me.Xr_sum_sum_da.Name = "Xr_sum_sum_da"
        Me.Xr_sum_sum_da.StylePriority.UseTextAlignment = false
        XrSummary4.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.Xr_sum_sum_da.Summary = XrSummary4
        Me.Xr_sum_sum_da.Text = "XrTableCell19"
        Me.Xr_sum_sum_da.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_sum_da.Weight = 0.3261602476747434R
        '
        'Xr_sum_sum_ma2
        '
        Me.Xr_sum_sum_ma2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([ma2])")})
        Me.Xr_sum_sum_ma2.Multiline = True
        Me.Xr_sum_sum_ma2.Name = "Xr_sum_sum_ma2"
        Me.Xr_sum_sum_ma2.StylePriority.UseTextAlignment = false
        XrSummary5.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.Xr_sum_sum_ma2.Summary = XrSummary5
        Me.Xr_sum_sum_ma2.Text = "XrTableCell18"
        Me.Xr_sum_sum_ma2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_sum_ma2.Weight = 0.3261602664661705R
        '
        'Xr_sum_sum_da2
        '
        Me.Xr_sum_sum_da2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([da2])")})
        Me.Xr_sum_sum_da2.Multiline = True
        Me.Xr_sum_sum_da2.Name = "Xr_sum_sum_da2"
        Me.Xr_sum_sum_da2.StylePriority.UseTextAlignment = false
        XrSummary6.Running = DevExpress.XtraReports.UI.SummaryRunning.Report
        Me.Xr_sum_sum_da2.Summary = XrSummary6
        Me.Xr_sum_sum_da2.Text = "XrTableCell2"
        Me.Xr_sum_sum_da2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_sum_da2.Weight = 0.30153011910233285R
        '
        'XrLine1
        '
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(9.750015!, 0.0!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(1050.0!, 8.0!)
        '
        'Titel
        '
        Me.Titel.AllowNull = True
        Me.Titel.Description = "Titel"
        Me.Titel.Name = "Titel"
        Me.Titel.Visible = False
        '
        'XrControlStyle1
        '
        Me.XrControlStyle1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.XrControlStyle1.Name = "XrControlStyle1"
        Me.XrControlStyle1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel6, Me.XrLabel37, Me.XrLabel22, Me.XrPageInfo2, Me.XrPageInfo1})
        Me.PageFooter.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.PageFooter.HeightF = 41.9946!
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.StylePriority.UseFont = false
        '
        'XrLabel6
        '
        Me.XrLabel6.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel6.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.00029!)
        Me.XrLabel6.Multiline = True
        Me.XrLabel6.Name = "XrLabel6"
        Me.XrLabel6.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel6.SizeF = New System.Drawing.SizeF(525.8032!, 18.83338!)
        Me.XrLabel6.StylePriority.UseFont = false
        Me.XrLabel6.StylePriority.UseTextAlignment = false
        Me.XrLabel6.Text = CStr("" & TelvaBex.TelvaBexModule.SystemTypeText2 & "")
        Me.XrLabel6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel37
        '
        Me.XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        Me.XrLabel37.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(863.4644!, 10.00004!)
        Me.XrLabel37.Multiline = True
        Me.XrLabel37.Name = "XrLabel37"
        Me.XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel37.SizeF = New System.Drawing.SizeF(92.48508!, 18.83334!)
        Me.XrLabel37.StylePriority.UseFont = false
        Me.XrLabel37.StylePriority.UseTextAlignment = false
        Me.XrLabel37.Text = "XrLabel37"
        Me.XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel22
        '
        Me.XrLabel22.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(784.2781!, 9.999974!)
        Me.XrLabel22.Multiline = True
        Me.XrLabel22.Name = "XrLabel22"
        Me.XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel22.SizeF = New System.Drawing.SizeF(79.18625!, 18.83338!)
        Me.XrLabel22.StylePriority.UseFont = false
        Me.XrLabel22.Text = "اسم المستخدم :"
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(956.0264!, 10.00036!)
        Me.XrPageInfo2.Name = "XrPageInfo2"
        Me.XrPageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo2.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.XrPageInfo2.SizeF = New System.Drawing.SizeF(113.2025!, 18.83335!)
        Me.XrPageInfo2.StylePriority.UseFont = false
        Me.XrPageInfo2.TextFormatString = "{0:HH:mm:ss dd-MM-yyyy}"
        '
        'XrPageInfo1
        '
        Me.XrPageInfo1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(525.8033!, 9.076818!)
        Me.XrPageInfo1.Name = "XrPageInfo1"
        Me.XrPageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo1.SizeF = New System.Drawing.SizeF(72.22659!, 18.83335!)
        Me.XrPageInfo1.StylePriority.UseFont = false
        Me.XrPageInfo1.TextFormatString = "{0} / {1}"
        '
        'sum_ma
        '
        Me.sum_ma.DataMember = "MyDT"
        Me.sum_ma.Expression = "Sum([ma])"
        Me.sum_ma.Name = "sum_ma"
        '
        'sum_ma1
        '
        Me.sum_ma1.DataMember = "MyDT"
        Me.sum_ma1.Expression = "Sum([ma1])"
        Me.sum_ma1.Name = "sum_ma1"
        '
        'sum_da1
        '
        Me.sum_da1.DataMember = "MyDT"
        Me.sum_da1.Expression = "Sum([da1])"
        Me.sum_da1.Name = "sum_da1"
        '
        'sum_da
        '
        Me.sum_da.DataMember = "MyDT"
        Me.sum_da.Expression = "Sum([da])"
        Me.sum_da.Name = "sum_da"
        '
        'mezan_Detail
        '
        Me.mezan_Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable1})
        Me.mezan_Detail.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.mezan_Detail.HeightF = 30.0!
        Me.mezan_Detail.Name = "mezan_Detail"
        Me.mezan_Detail.StylePriority.UseFont = false
        '
        'XrTable1
        '
        Me.XrTable1.LocationFloat = New DevExpress.Utils.PointFloat(0.2707901!, 0.0!)
        Me.XrTable1.Name = "XrTable1"
        Me.XrTable1.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow1})
        Me.XrTable1.SizeF = New System.Drawing.SizeF(1071.729!, 30.0!)
        '
        'XrTableRow1
        '
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell4, Me.XrTableCell5, Me.Xr_ma1, Me.Xr_da1, Me.Xr_ma, Me.Xr_da, Me.Xr_ma2, Me.Xr_da2})
        Me.XrTableRow1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.XrTableRow1.Name = "XrTableRow1"
        Me.XrTableRow1.OddStyleName = "XrControlStyle1"
        Me.XrTableRow1.StylePriority.UseFont = false
        Me.XrTableRow1.Weight = 13.799999999999999R
        '
        'XrTableCell4
        '
        Me.XrTableCell4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TreeNum]")})
        Me.XrTableCell4.Multiline = True
        Me.XrTableCell4.Name = "XrTableCell4"
        Me.XrTableCell4.StylePriority.UseTextAlignment = false
        Me.XrTableCell4.Text = "XrTableCell4"
        Me.XrTableCell4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell4.Weight = 0.26125194274206975R
        '
        'XrTableCell5
        '
        Me.XrTableCell5.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TreeName]")})
        Me.XrTableCell5.Multiline = True
        Me.XrTableCell5.Name = "XrTableCell5"
        Me.XrTableCell5.StylePriority.UseTextAlignment = false
        Me.XrTableCell5.Text = "XrTableCell5"
        Me.XrTableCell5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell5.Weight = 0.45308288177143907R
        '
        'Xr_ma1
        '
        Me.Xr_ma1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ma1]")})
        Me.Xr_ma1.Multiline = True
        Me.Xr_ma1.Name = "Xr_ma1"
        Me.Xr_ma1.StylePriority.UseTextAlignment = false
        Me.Xr_ma1.Text = "Xr_ma1"
        Me.Xr_ma1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_ma1.Weight = 0.27934914715621667R
        '
        'Xr_da1
        '
        Me.Xr_da1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[da1]")})
        Me.Xr_da1.Multiline = True
        Me.Xr_da1.Name = "Xr_da1"
        Me.Xr_da1.StylePriority.UseTextAlignment = false
        Me.Xr_da1.Text = "Xr_da1"
        Me.Xr_da1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_da1.Weight = 0.2973221718781432R
        '
        'Xr_ma
        '
        Me.Xr_ma.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ma]")})
        Me.Xr_ma.Multiline = True
        Me.Xr_ma.Name = "Xr_ma"
        Me.Xr_ma.StylePriority.UseTextAlignment = false
        Me.Xr_ma.Text = "Xr_ma"
        Me.Xr_ma.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_ma.Weight = 0.3261603228404521R
        '
        'Xr_da
        '
        Me.Xr_da.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[da]")})
        Me.Xr_da.Multiline = True
        Me.Xr_da.Name = "Xr_da"
        Me.Xr_da.StylePriority.UseTextAlignment = false
        Me.Xr_da.Text = "Xr_da"
        Me.Xr_da.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_da.Weight = 0.3261602476747434R
        '
        'Xr_ma2
        '
        Me.Xr_ma2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ma2]")})
        Me.Xr_ma2.Multiline = True
        Me.Xr_ma2.Name = "Xr_ma2"
        Me.Xr_ma2.StylePriority.UseTextAlignment = false
        Me.Xr_ma2.Text = "Xr_ma2"
        Me.Xr_ma2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_ma2.Weight = 0.3261602664661705R
        '
        'Xr_da2
        '
        Me.Xr_da2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[da2]")})
        Me.Xr_da2.Multiline = True
        Me.Xr_da2.Name = "Xr_da2"
        Me.Xr_da2.StylePriority.UseTextAlignment = false
        Me.Xr_da2.Text = "Xr_da2"
        Me.Xr_da2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_da2.Weight = 0.30153011910233285R
        '
        'DetailReport
        '
        Me.DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.mezan_Detail})
        Me.DetailReport.DataMember = "MyDT"
        Me.DetailReport.Level = 0
        Me.DetailReport.Name = "DetailReport"
        '
        'mezan_group
        '
        Me.mezan_group.Expanded = False
        Me.mezan_group.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.mezan_group.HeightF = 0.0!
        Me.mezan_group.Name = "mezan_group"
        Me.mezan_group.StylePriority.UseFont = false
        '
        'XrTable5
        '
        Me.XrTable5.LocationFloat = New DevExpress.Utils.PointFloat(2.542138E-05!, 0.0!)
        Me.XrTable5.Name = "XrTable5"
        Me.XrTable5.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.RowDetails})
        Me.XrTable5.SizeF = New System.Drawing.SizeF(1071.729!, 30.0!)
        '
        'RowDetails
        '
        Me.RowDetails.BackColor = System.Drawing.Color.WhiteSmoke
        Me.RowDetails.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell28, Me.XrTableCell29, Me.Xr_sum_ma1, Me.Xr_sum_da1, Me.Xr_sum_ma, Me.Xr_sum_da, Me.Xr_sum_ma2, Me.Xr_sum_da2})
        Me.RowDetails.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        Me.RowDetails.Name = "RowDetails"
        Me.RowDetails.OddStyleName = "XrControlStyle1"
        Me.RowDetails.StylePriority.UseBackColor = false
        Me.RowDetails.StylePriority.UseFont = false
        Me.RowDetails.Weight = 13.799999999999999R
        '
        'XrTableCell28
        '
        Me.XrTableCell28.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TreeNum_3]")})
        Me.XrTableCell28.Multiline = True
        Me.XrTableCell28.Name = "XrTableCell28"
        Me.XrTableCell28.StylePriority.UseTextAlignment = false
        Me.XrTableCell28.Text = "XrTableCell4"
        Me.XrTableCell28.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell28.Weight = 0.2612517924106236R
        '
        'XrTableCell29
        '
        Me.XrTableCell29.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[TreeName_3]")})
        Me.XrTableCell29.Multiline = True
        Me.XrTableCell29.Name = "XrTableCell29"
        Me.XrTableCell29.StylePriority.UseTextAlignment = false
        Me.XrTableCell29.Text = "XrTableCell5"
        Me.XrTableCell29.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.XrTableCell29.Weight = 0.45308303210288525R
        '
        'Xr_sum_ma1
        '
        Me.Xr_sum_ma1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([ma1])")})
        Me.Xr_sum_ma1.Multiline = True
        Me.Xr_sum_ma1.Name = "Xr_sum_ma1"
        Me.Xr_sum_ma1.StylePriority.UseTextAlignment = false
        XrSummary7.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.Xr_sum_ma1.Summary = XrSummary7
        Me.Xr_sum_ma1.Text = "XrTableCell6"
        Me.Xr_sum_ma1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_ma1.Weight = 0.27934914715621667R
        '
        'Xr_sum_da1
        '
        Me.Xr_sum_da1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([da1])")})
        Me.Xr_sum_da1.Multiline = True
        Me.Xr_sum_da1.Name = "Xr_sum_da1"
        Me.Xr_sum_da1.StylePriority.UseTextAlignment = false
        XrSummary8.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.Xr_sum_da1.Summary = XrSummary8
        Me.Xr_sum_da1.Text = "XrTableCell22"
        Me.Xr_sum_da1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_da1.Weight = 0.2973221718781432R
        '
        'Xr_sum_ma
        '
        Me.Xr_sum_ma.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([ma])")})
        Me.Xr_sum_ma.Multiline = True
        Me.Xr_sum_ma.Name = "Xr_sum_ma"
        Me.Xr_sum_ma.StylePriority.UseTextAlignment = false
        XrSummary9.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.Xr_sum_ma.Summary = XrSummary9
        Me.Xr_sum_ma.Text = "XrTableCell20"
        Me.Xr_sum_ma.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_ma.Weight = 0.3261603228404521R
        '
        'Xr_sum_da
        '
        Me.Xr_sum_da.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([da])")})
        Me.Xr_sum_da.Multiline = True
        Me.Xr_sum_da.Name = "Xr_sum_da"
        Me.Xr_sum_da.StylePriority.UseTextAlignment = false
        XrSummary10.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.Xr_sum_da.Summary = XrSummary10
        Me.Xr_sum_da.Text = "XrTableCell19"
        Me.Xr_sum_da.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_da.Weight = 0.3261602476747434R
        '
        'Xr_sum_ma2
        '
        Me.Xr_sum_ma2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([ma2])")})
        Me.Xr_sum_ma2.Multiline = True
        Me.Xr_sum_ma2.Name = "Xr_sum_ma2"
        Me.Xr_sum_ma2.StylePriority.UseTextAlignment = false
        XrSummary11.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.Xr_sum_ma2.Summary = XrSummary11
        Me.Xr_sum_ma2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_ma2.Weight = 0.3261602664661705R
        '
        'Xr_sum_da2
        '
        Me.Xr_sum_da2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumSum([da2])")})
        Me.Xr_sum_da2.Multiline = True
        Me.Xr_sum_da2.Name = "Xr_sum_da2"
        Me.Xr_sum_da2.StylePriority.UseTextAlignment = false
        XrSummary12.Running = DevExpress.XtraReports.UI.SummaryRunning.Group
        Me.Xr_sum_da2.Summary = XrSummary12
        Me.Xr_sum_da2.Text = "XrTableCell2"
        Me.Xr_sum_da2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Xr_sum_da2.Weight = 0.30153011910233285R
        '
        'GroupHeaderBand1
        '
        Me.GroupHeaderBand1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable5})
        Me.GroupHeaderBand1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("TreeID_3", DevExpress.XtraReports.UI.XRColumnSortOrder.Ascending)})
        Me.GroupHeaderBand1.HeightF = 30.0!
        Me.GroupHeaderBand1.Name = "GroupHeaderBand1"
        '
        'sum_ma2
        '
        Me.sum_ma2.DataMember = "MyDT"
        Me.sum_ma2.Expression = "Sum([ma2])"
        Me.sum_ma2.Name = "sum_ma2"
        '
        'sum_da2
        '
        Me.sum_da2.DataMember = "MyDT"
        Me.sum_da2.Expression = "Sum([da2])"
        Me.sum_da2.Name = "sum_da2"
        '
        'UserName
        '
        Me.UserName.AllowNull = True
        Me.UserName.Description = "UserName"
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        '
        'FromDate
        '
        Me.FromDate.AllowNull = True
        Me.FromDate.Description = "FromDate"
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Visible = False
        '
        'ToDate
        '
        Me.ToDate.AllowNull = True
        Me.ToDate.Description = "ToDate"
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Visible = False
        '
        'RptMezanAlmoraja
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageHeader, Me.ReportFooter, Me.DetailReport, Me.PageFooter, Me.GroupHeaderBand1, Me.mezan_group})
        Me.CalculatedFields.AddRange(New DevExpress.XtraReports.UI.CalculatedField() {Me.sum_ma, Me.sum_da, Me.sum_ma1, Me.sum_da1, Me.sum_ma2, Me.sum_da2})
        Me.DataMember = "MyDT"
        Me.Landscape = True
        Me.Margins = New DevExpress.Drawing.DXMargins(50.0!, 45.0!, 25.0!, 50.0!)
        Me.PageHeight = 827
        Me.PageWidth = 1169
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ParameterPanelLayoutItems.AddRange(New DevExpress.XtraReports.Parameters.ParameterPanelLayoutItem() {New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.Titel, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.UserName, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.FromDate, DevExpress.XtraReports.Parameters.Orientation.Horizontal), New DevExpress.XtraReports.Parameters.ParameterLayoutItem(Me.ToDate, DevExpress.XtraReports.Parameters.Orientation.Horizontal)})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.Titel, Me.UserName, Me.FromDate, Me.ToDate})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        XrWatermark1.Id = "Watermark1"
        Me.Watermarks.AddRange(New DevExpress.XtraPrinting.Drawing.Watermark() {XrWatermark1})
        CType(Me.XrTable4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents XrTable2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrTableCell13 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Titel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTableCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrControlStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrTableCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents XrTableCell16 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell8 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents sum_ma As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents sum_ma1 As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents sum_da1 As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents sum_da As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents mezan_Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents DetailReport As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents mezan_group As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents GroupHeaderBand1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents XrTable1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_ma1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_da1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_ma As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_da As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_ma2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_da2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTable3 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell17 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell33 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_sum_ma1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_sum_da1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_sum_ma As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_sum_da As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_sum_ma2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_sum_da2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTable5 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents RowDetails As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell28 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell29 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_ma1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_da1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_ma As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_da As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_ma2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Xr_sum_da2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents sum_ma2 As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents sum_da2 As DevExpress.XtraReports.UI.CalculatedField
    Friend WithEvents XrTable4 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow4 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell40 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell23 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell25 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell26 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel5 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents XrLabel6 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel37 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel22 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents FromDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ToDate As DevExpress.XtraReports.Parameters.Parameter
End Class
