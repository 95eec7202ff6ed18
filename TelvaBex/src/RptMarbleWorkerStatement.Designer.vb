<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptMarbleWorkerStatement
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
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle2 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.XrControlStyle3 = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.XrLabel4 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel15 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel16 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel10 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel17 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelTitel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrHesabInfo = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine2 = New DevExpress.XtraReports.UI.XRLine()
        Me.HeaderTable = New DevExpress.XtraReports.UI.XRTable()
        Me.HeaderTableRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.HeaderNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderDate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderDocument = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderService = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderUnit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderNet = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderRate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderWage = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailTable = New DevExpress.XtraReports.UI.XRTable()
        Me.DetailTableRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CellNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellDate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellDocument = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellService = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellEdges = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellQuantity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellUnit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellNet = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellRate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellWage = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrLine1 = New DevExpress.XtraReports.UI.XRLine()
        Me.XrTable3 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableTotal = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrLabel21 = New DevExpress.XtraReports.UI.XRLabel()
        Me.CountLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel14 = New DevExpress.XtraReports.UI.XRLabel()
        Me.WorkerTotalLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabelUserSing = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel3 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress_2 = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportTitle = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TechnicianName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FromDateText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ToDateText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UserName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.OperationCount = New DevExpress.XtraReports.Parameters.Parameter()
        Me.WorkerTotal = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailTable, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'ReportHeader
        '
        Me.ReportHeader.Name = "ReportHeader"
        '
        'PageHeader
        '
        Me.PageHeader.Name = "PageHeader"
        '
        'Detail
        '
        Me.Detail.Name = "Detail"
        Me.Detail.StylePriority.UseTextAlignment = False
        Me.Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageFooter
        '
        Me.PageFooter.Name = "PageFooter"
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
        'Logo
        '
        Me.Logo.Name = "Logo"
        Me.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(4.374496!, 10.00002!)
        Me.Logo.SizeF = New System.Drawing.SizeF(780.0372!, 97.4584!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'XrLabel4
        '
        Me.XrLabel4.Name = "XrLabel4"
        Me.XrLabel4.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel")})
        Me.XrLabel4.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel4.LocationFloat = New DevExpress.Utils.PointFloat(4.207331!, 10.00002!)
        Me.XrLabel4.Multiline = True
        Me.XrLabel4.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel4.SizeF = New System.Drawing.SizeF(761.933!, 37.58334!)
        Me.XrLabel4.StylePriority.UseFont = False
        Me.XrLabel4.StylePriority.UseTextAlignment = False
        Me.XrLabel4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel15
        '
        Me.XrLabel15.Name = "XrLabel15"
        Me.XrLabel15.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraTitel_2")})
        Me.XrLabel15.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel15.LocationFloat = New DevExpress.Utils.PointFloat(30.55156!, 10.00002!)
        Me.XrLabel15.Multiline = True
        Me.XrLabel15.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel15.SizeF = New System.Drawing.SizeF(756.2814!, 37.58334!)
        Me.XrLabel15.StylePriority.UseFont = False
        Me.XrLabel15.StylePriority.UseTextAlignment = False
        Me.XrLabel15.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel1
        '
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel")})
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(4.291134!, 52.58334!)
        Me.XrLabel1.Multiline = True
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(761.9328!, 23.74998!)
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.StylePriority.UseTextAlignment = False
        Me.XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel16
        '
        Me.XrLabel16.Name = "XrLabel16"
        Me.XrLabel16.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?FatoraSubTitel_2")})
        Me.XrLabel16.Font = New DevExpress.Drawing.DXFont("Segoe UI", 12.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel16.LocationFloat = New DevExpress.Utils.PointFloat(30.63518!, 52.58334!)
        Me.XrLabel16.Multiline = True
        Me.XrLabel16.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel16.SizeF = New System.Drawing.SizeF(756.2814!, 23.74998!)
        Me.XrLabel16.StylePriority.UseFont = False
        Me.XrLabel16.StylePriority.UseTextAlignment = False
        Me.XrLabel16.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabel10
        '
        Me.XrLabel10.Name = "XrLabel10"
        Me.XrLabel10.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress")})
        Me.XrLabel10.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel10.LocationFloat = New DevExpress.Utils.PointFloat(4.374493!, 80.33333!)
        Me.XrLabel10.Multiline = True
        Me.XrLabel10.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel10.SizeF = New System.Drawing.SizeF(761.933!, 27.12505!)
        Me.XrLabel10.StylePriority.UseFont = False
        Me.XrLabel10.StylePriority.UseTextAlignment = False
        Me.XrLabel10.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel17
        '
        Me.XrLabel17.Name = "XrLabel17"
        Me.XrLabel17.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?Adress_2")})
        Me.XrLabel17.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel17.LocationFloat = New DevExpress.Utils.PointFloat(30.71874!, 80.33333!)
        Me.XrLabel17.Multiline = True
        Me.XrLabel17.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel17.SizeF = New System.Drawing.SizeF(756.2813!, 27.12505!)
        Me.XrLabel17.StylePriority.UseFont = False
        Me.XrLabel17.StylePriority.UseTextAlignment = False
        Me.XrLabel17.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'XrLabelTitel
        '
        Me.XrLabelTitel.Name = "XrLabelTitel"
        Me.XrLabelTitel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportTitle")})
        Me.XrLabelTitel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabelTitel.LocationFloat = New DevExpress.Utils.PointFloat(4.290939!, 126.7918!)
        Me.XrLabelTitel.Multiline = True
        Me.XrLabelTitel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelTitel.SizeF = New System.Drawing.SizeF(529.6176!, 50.00002!)
        Me.XrLabelTitel.StylePriority.UseBackColor = False
        Me.XrLabelTitel.StylePriority.UseFont = False
        Me.XrLabelTitel.StylePriority.UseTextAlignment = False
        Me.XrLabelTitel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrHesabInfo
        '
        Me.XrHesabInfo.Name = "XrHesabInfo"
        Me.XrHesabInfo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الفني : ' + ?TechnicianName + '     من تاريخ : ' + ?FromDateText + '     إلى تاريخ : ' + ?ToDateText")})
        Me.XrHesabInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrHesabInfo.LocationFloat = New DevExpress.Utils.PointFloat(2.541676!, 189.2918!)
        Me.XrHesabInfo.Multiline = True
        Me.XrHesabInfo.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrHesabInfo.SizeF = New System.Drawing.SizeF(784.4584!, 31.25005!)
        Me.XrHesabInfo.StylePriority.UseFont = False
        Me.XrHesabInfo.StylePriority.UseTextAlignment = False
        Me.XrHesabInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.Logo, Me.XrLabel4, Me.XrLabel15, Me.XrLabel1, Me.XrLabel16, Me.XrLabel10, Me.XrLabel17, Me.XrLabelTitel, Me.XrHesabInfo})
        Me.ReportHeader.HeightF = 227.0001!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'XrLine2
        '
        Me.XrLine2.LocationFloat = New DevExpress.Utils.PointFloat(9.916603!, 29.99999!)
        Me.XrLine2.Name = "XrLine2"
        Me.XrLine2.SizeF = New System.Drawing.SizeF(767.4118!, 8.000002!)
        '
        'HeaderTable
        '
        Me.HeaderTable.Name = "HeaderTable"
        Me.HeaderTable.Font = New DevExpress.Drawing.DXFont("Times New Roman", 9.75!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.HeaderTable.SizeF = New System.Drawing.SizeF(787.0!, 30.0!)
        Me.HeaderTable.StylePriority.UseFont = False
        Me.HeaderTable.StylePriority.UseTextAlignment = False
        Me.HeaderTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.HeaderTableRow})
        '
        'HeaderTableRow
        '
        Me.HeaderTableRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.HeaderTableRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.HeaderNo, Me.HeaderDate, Me.HeaderDocument, Me.HeaderService, Me.HeaderEdges, Me.HeaderQuantity, Me.HeaderUnit, Me.HeaderNet, Me.HeaderRate, Me.HeaderWage})
        Me.HeaderTableRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        Me.HeaderTableRow.Name = "HeaderTableRow"
        Me.HeaderTableRow.StylePriority.UseBackColor = False
        Me.HeaderTableRow.StylePriority.UseFont = False
        Me.HeaderTableRow.Weight = 18.127947674808276R
        '
        'HeaderNo
        '
        Me.HeaderNo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderNo.Multiline = True
        Me.HeaderNo.Name = "HeaderNo"
        Me.HeaderNo.StylePriority.UseFont = False
        Me.HeaderNo.StylePriority.UseTextAlignment = False
        Me.HeaderNo.Text = "ت.م"
        Me.HeaderNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderNo.Weight = 36.0R
        '
        'HeaderDate
        '
        Me.HeaderDate.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderDate.Multiline = True
        Me.HeaderDate.Name = "HeaderDate"
        Me.HeaderDate.StylePriority.UseFont = False
        Me.HeaderDate.StylePriority.UseTextAlignment = False
        Me.HeaderDate.Text = "التاريخ"
        Me.HeaderDate.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderDate.Weight = 80.0R
        '
        'HeaderDocument
        '
        Me.HeaderDocument.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderDocument.Multiline = True
        Me.HeaderDocument.Name = "HeaderDocument"
        Me.HeaderDocument.StylePriority.UseFont = False
        Me.HeaderDocument.StylePriority.UseTextAlignment = False
        Me.HeaderDocument.Text = "المستند"
        Me.HeaderDocument.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderDocument.Weight = 80.0R
        '
        'HeaderService
        '
        Me.HeaderService.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderService.Multiline = True
        Me.HeaderService.Name = "HeaderService"
        Me.HeaderService.StylePriority.UseFont = False
        Me.HeaderService.StylePriority.UseTextAlignment = False
        Me.HeaderService.Text = "المصنعية"
        Me.HeaderService.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderService.Weight = 120.0R
        '
        'HeaderEdges
        '
        Me.HeaderEdges.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderEdges.Multiline = True
        Me.HeaderEdges.Name = "HeaderEdges"
        Me.HeaderEdges.StylePriority.UseFont = False
        Me.HeaderEdges.StylePriority.UseTextAlignment = False
        Me.HeaderEdges.Text = "الحواف"
        Me.HeaderEdges.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderEdges.Weight = 100.0R
        '
        'HeaderQuantity
        '
        Me.HeaderQuantity.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderQuantity.Multiline = True
        Me.HeaderQuantity.Name = "HeaderQuantity"
        Me.HeaderQuantity.StylePriority.UseFont = False
        Me.HeaderQuantity.StylePriority.UseTextAlignment = False
        Me.HeaderQuantity.Text = "الكمية"
        Me.HeaderQuantity.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderQuantity.Weight = 60.0R
        '
        'HeaderUnit
        '
        Me.HeaderUnit.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderUnit.Multiline = True
        Me.HeaderUnit.Name = "HeaderUnit"
        Me.HeaderUnit.StylePriority.UseFont = False
        Me.HeaderUnit.StylePriority.UseTextAlignment = False
        Me.HeaderUnit.Text = "الوحدة"
        Me.HeaderUnit.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderUnit.Weight = 55.0R
        '
        'HeaderNet
        '
        Me.HeaderNet.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderNet.Multiline = True
        Me.HeaderNet.Name = "HeaderNet"
        Me.HeaderNet.StylePriority.UseFont = False
        Me.HeaderNet.StylePriority.UseTextAlignment = False
        Me.HeaderNet.Text = "صافي المصنعية"
        Me.HeaderNet.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderNet.Weight = 85.0R
        '
        'HeaderRate
        '
        Me.HeaderRate.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderRate.Multiline = True
        Me.HeaderRate.Name = "HeaderRate"
        Me.HeaderRate.StylePriority.UseFont = False
        Me.HeaderRate.StylePriority.UseTextAlignment = False
        Me.HeaderRate.Text = "تعريف الأجر"
        Me.HeaderRate.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderRate.Weight = 80.0R
        '
        'HeaderWage
        '
        Me.HeaderWage.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderWage.Multiline = True
        Me.HeaderWage.Name = "HeaderWage"
        Me.HeaderWage.StylePriority.UseFont = False
        Me.HeaderWage.StylePriority.UseTextAlignment = False
        Me.HeaderWage.Text = "أجر الفني"
        Me.HeaderWage.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.HeaderWage.Weight = 91.0R
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine2, Me.HeaderTable})
        Me.PageHeader.HeightF = 41.99999!
        Me.PageHeader.Name = "PageHeader"
        '
        'DetailTable
        '
        Me.DetailTable.Name = "DetailTable"
        Me.DetailTable.Font = New DevExpress.Drawing.DXFont("Times New Roman", 9.0!)
        Me.DetailTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.DetailTable.SizeF = New System.Drawing.SizeF(787.0!, 35.0!)
        Me.DetailTable.OddStyleName = "XrControlStyle1"
        Me.DetailTable.StylePriority.UseFont = False
        Me.DetailTable.StylePriority.UseTextAlignment = False
        Me.DetailTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DetailTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.DetailTableRow})
        '
        'DetailTableRow
        '
        Me.DetailTableRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellNo, Me.CellDate, Me.CellDocument, Me.CellService, Me.CellEdges, Me.CellQuantity, Me.CellUnit, Me.CellNet, Me.CellRate, Me.CellWage})
        Me.DetailTableRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.DetailTableRow.Name = "DetailTableRow"
        Me.DetailTableRow.StylePriority.UseFont = False
        Me.DetailTableRow.Weight = 12.983954372860392R
        '
        'CellNo
        '
        Me.CellNo.Name = "CellNo"
        Me.CellNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "sumRecordNumber()")})
        Me.CellNo.Multiline = True
        XrSummary1.Running = CType(2, DevExpress.XtraReports.UI.SummaryRunning)
        Me.CellNo.Summary = XrSummary1
        Me.CellNo.StylePriority.UseTextAlignment = False
        Me.CellNo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellNo.Weight = 36.0R
        '
        'CellDate
        '
        Me.CellDate.Name = "CellDate"
        Me.CellDate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[InvoiceDate]")})
        Me.CellDate.Multiline = True
        Me.CellDate.CanGrow = True
        Me.CellDate.StylePriority.UseTextAlignment = False
        Me.CellDate.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellDate.TextFormatString = "{0:yyyy-MM-dd}"
        Me.CellDate.Weight = 80.0R
        '
        'CellDocument
        '
        Me.CellDocument.Name = "CellDocument"
        Me.CellDocument.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[InvoiceNumber]")})
        Me.CellDocument.Multiline = True
        Me.CellDocument.CanGrow = True
        Me.CellDocument.StylePriority.UseTextAlignment = False
        Me.CellDocument.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellDocument.Weight = 80.0R
        '
        'CellService
        '
        Me.CellService.Name = "CellService"
        Me.CellService.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ServiceName]")})
        Me.CellService.Multiline = True
        Me.CellService.CanGrow = True
        Me.CellService.StylePriority.UseTextAlignment = False
        Me.CellService.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellService.Weight = 120.0R
        '
        'CellEdges
        '
        Me.CellEdges.Name = "CellEdges"
        Me.CellEdges.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EdgesText]")})
        Me.CellEdges.Multiline = True
        Me.CellEdges.CanGrow = True
        Me.CellEdges.StylePriority.UseTextAlignment = False
        Me.CellEdges.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellEdges.Weight = 100.0R
        '
        'CellQuantity
        '
        Me.CellQuantity.Name = "CellQuantity"
        Me.CellQuantity.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Quantity]")})
        Me.CellQuantity.Multiline = True
        Me.CellQuantity.StylePriority.UseTextAlignment = False
        Me.CellQuantity.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellQuantity.TextFormatString = "{0:N3}"
        Me.CellQuantity.Weight = 60.0R
        '
        'CellUnit
        '
        Me.CellUnit.Name = "CellUnit"
        Me.CellUnit.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitName]")})
        Me.CellUnit.Multiline = True
        Me.CellUnit.CanGrow = True
        Me.CellUnit.StylePriority.UseTextAlignment = False
        Me.CellUnit.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellUnit.Weight = 55.0R
        '
        'CellNet
        '
        Me.CellNet.Name = "CellNet"
        Me.CellNet.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[NetServiceAmount]")})
        Me.CellNet.Multiline = True
        Me.CellNet.StylePriority.UseTextAlignment = False
        Me.CellNet.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellNet.TextFormatString = "{0:N3}"
        Me.CellNet.Weight = 85.0R
        '
        'CellRate
        '
        Me.CellRate.Name = "CellRate"
        Me.CellRate.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WageRateText]")})
        Me.CellRate.Multiline = True
        Me.CellRate.CanGrow = True
        Me.CellRate.StylePriority.UseTextAlignment = False
        Me.CellRate.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellRate.Weight = 80.0R
        '
        'CellWage
        '
        Me.CellWage.Name = "CellWage"
        Me.CellWage.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WageAmount]")})
        Me.CellWage.Multiline = True
        Me.CellWage.StylePriority.UseTextAlignment = False
        Me.CellWage.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellWage.TextFormatString = "{0:N3}"
        Me.CellWage.Weight = 91.0R
        '
        'Detail
        '
        Me.Detail.Controls.Add(Me.DetailTable)
        Me.Detail.HeightF = 39.79!
        Me.Detail.Name = "Detail"
        '
        'XrLine1
        '
        Me.XrLine1.LocationFloat = New DevExpress.Utils.PointFloat(9.916651!, 0.0!)
        Me.XrLine1.Name = "XrLine1"
        Me.XrLine1.SizeF = New System.Drawing.SizeF(767.4118!, 8.0!)
        '
        'XrTable3
        '
        Me.XrTable3.LocationFloat = New DevExpress.Utils.PointFloat(0.08341408!, 8.0!)
        Me.XrTable3.Name = "XrTable3"
        Me.XrTable3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 96.0!)
        Me.XrTable3.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow3})
        Me.XrTable3.SizeF = New System.Drawing.SizeF(784.3285!, 56.25!)
        '
        'XrTableRow3
        '
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableTotal})
        Me.XrTableRow3.Name = "XrTableRow3"
        Me.XrTableRow3.Weight = 1.0R
        '
        'XrTableTotal
        '
        Me.XrTableTotal.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel21, Me.CountLabel, Me.XrLabel14, Me.WorkerTotalLabel})
        Me.XrTableTotal.Multiline = True
        Me.XrTableTotal.Name = "XrTableTotal"
        Me.XrTableTotal.Text = "XrTableTotal"
        Me.XrTableTotal.Weight = 1.0R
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
        Me.XrLabel21.Text = "عدد العمليات :"
        '
        'CountLabel
        '
        Me.CountLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?OperationCount")})
        Me.CountLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CountLabel.LocationFloat = New DevExpress.Utils.PointFloat(105.9235!, 0.0001273155!)
        Me.CountLabel.Multiline = True
        Me.CountLabel.Name = "CountLabel"
        Me.CountLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.CountLabel.SizeF = New System.Drawing.SizeF(101.7992!, 25.0!)
        Me.CountLabel.StylePriority.UseTextAlignment = False
        Me.CountLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrLabel14
        '
        Me.XrLabel14.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.XrLabel14.LocationFloat = New DevExpress.Utils.PointFloat(560.0!, 0.0001220703!)
        Me.XrLabel14.Multiline = True
        Me.XrLabel14.Name = "XrLabel14"
        Me.XrLabel14.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel14.SizeF = New System.Drawing.SizeF(119.0!, 25.0!)
        Me.XrLabel14.StylePriority.UseTextAlignment = False
        Me.XrLabel14.Text = "إجمالي أجر الفني :"
        Me.XrLabel14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'WorkerTotalLabel
        '
        Me.WorkerTotalLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?WorkerTotal")})
        Me.WorkerTotalLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.WorkerTotalLabel.LocationFloat = New DevExpress.Utils.PointFloat(681.2159!, 0.0!)
        Me.WorkerTotalLabel.Multiline = True
        Me.WorkerTotalLabel.Name = "WorkerTotalLabel"
        Me.WorkerTotalLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.WorkerTotalLabel.SizeF = New System.Drawing.SizeF(103.0295!, 25.0!)
        Me.WorkerTotalLabel.StylePriority.UseTextAlignment = False
        Me.WorkerTotalLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.WorkerTotalLabel.TextFormatString = "{0:N3}"
        '
        'XrLabelUserSing
        '
        Me.XrLabelUserSing.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Underline)
        Me.XrLabelUserSing.LocationFloat = New DevExpress.Utils.PointFloat(572.4064!, 70.0!)
        Me.XrLabelUserSing.Multiline = True
        Me.XrLabelUserSing.Name = "XrLabelUserSing"
        Me.XrLabelUserSing.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabelUserSing.SizeF = New System.Drawing.SizeF(98.28372!, 38.62497!)
        Me.XrLabelUserSing.StylePriority.UseTextAlignment = False
        Me.XrLabelUserSing.Text = "الـتـوقـيـع والـخـتـم "
        Me.XrLabelUserSing.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLine1, Me.XrTable3, Me.XrLabelUserSing})
        Me.ReportFooter.HeightF = 115.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'XrLabel3
        '
        Me.XrLabel3.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel3.LocationFloat = New DevExpress.Utils.PointFloat(2.541687!, 10.00029!)
        Me.XrLabel3.Multiline = True
        Me.XrLabel3.Name = "LblVelratoBrand"
        Me.XrLabel3.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel3.SizeF = New System.Drawing.SizeF(413.3892!, 18.83338!)
        Me.XrLabel3.LockedInUserDesigner = True
        Me.XrLabel3.StylePriority.UseTextAlignment = False
        Me.XrLabel3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.XrLabel3.Text = ""
        '
        'XrPageInfo1
        '
        Me.XrPageInfo1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(415.9309!, 10.00002!)
        Me.XrPageInfo1.Name = "XrPageInfo1"
        Me.XrPageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo1.SizeF = New System.Drawing.SizeF(72.22659!, 18.83335!)
        Me.XrPageInfo1.StylePriority.UseTextAlignment = False
        Me.XrPageInfo1.TextFormatString = "{0} / {1}"
        '
        'XrLabel22
        '
        Me.XrLabel22.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(492.0493!, 10.0!)
        Me.XrLabel22.Multiline = True
        Me.XrLabel22.Name = "XrLabel22"
        Me.XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel22.SizeF = New System.Drawing.SizeF(79.18625!, 18.83338!)
        Me.XrLabel22.StylePriority.UseTextAlignment = False
        Me.XrLabel22.Text = "اسم المستخدم :"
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
        Me.XrLabel37.StylePriority.UseTextAlignment = False
        Me.XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(663.7975!, 10.00034!)
        Me.XrPageInfo2.Name = "XrPageInfo2"
        Me.XrPageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo2.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        Me.XrPageInfo2.SizeF = New System.Drawing.SizeF(113.2025!, 18.83335!)
        Me.XrPageInfo2.StylePriority.UseTextAlignment = False
        Me.XrPageInfo2.TextFormatString = "{0:HH:mm:ss dd-MM-yyyy}"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel3, Me.XrLabel22, Me.XrLabel37, Me.XrPageInfo2, Me.XrPageInfo1})
        Me.PageFooter.HeightF = 37.91014!
        Me.PageFooter.Name = "PageFooter"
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
        'Adress
        '
        Me.Adress.AllowNull = True
        Me.Adress.Description = "Adress"
        Me.Adress.Name = "Adress"
        Me.Adress.Visible = False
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
        'ReportTitle
        '
        Me.ReportTitle.Name = "ReportTitle"
        Me.ReportTitle.Visible = False
        Me.ReportTitle.Type = GetType(String)
        Me.ReportTitle.Value = String.Empty
        '
        'TechnicianName
        '
        Me.TechnicianName.Name = "TechnicianName"
        Me.TechnicianName.Visible = False
        Me.TechnicianName.Type = GetType(String)
        Me.TechnicianName.Value = String.Empty
        '
        'FromDateText
        '
        Me.FromDateText.Name = "FromDateText"
        Me.FromDateText.Visible = False
        Me.FromDateText.Type = GetType(String)
        Me.FromDateText.Value = String.Empty
        '
        'ToDateText
        '
        Me.ToDateText.Name = "ToDateText"
        Me.ToDateText.Visible = False
        Me.ToDateText.Type = GetType(String)
        Me.ToDateText.Value = String.Empty
        '
        'UserName
        '
        Me.UserName.Name = "UserName"
        Me.UserName.Visible = False
        Me.UserName.Type = GetType(String)
        Me.UserName.Value = String.Empty
        '
        'OperationCount
        '
        Me.OperationCount.Name = "OperationCount"
        Me.OperationCount.Visible = False
        Me.OperationCount.Type = GetType(Integer)
        Me.OperationCount.Value = 0
        '
        'WorkerTotal
        '
        Me.WorkerTotal.Name = "WorkerTotal"
        Me.WorkerTotal.Visible = False
        Me.WorkerTotal.Type = GetType(Decimal)
        Me.WorkerTotal.Value = 0D
        '
        'RptMarbleWorkerStatement
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail, Me.ReportHeader, Me.PageHeader, Me.PageFooter, Me.ReportFooter})
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FatoraTitel, Me.FatoraSubTitel, Me.Adress, Me.FatoraTitel_2, Me.FatoraSubTitel_2, Me.Adress_2, Me.ReportTitle, Me.TechnicianName, Me.FromDateText, Me.ToDateText, Me.UserName, Me.OperationCount, Me.WorkerTotal})
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.RequestParameters = False
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.XrControlStyle1, Me.XrControlStyle2, Me.XrControlStyle3})
        Me.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.Version = "24.2"
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents XrControlStyle1 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle2 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents XrControlStyle3 As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents XrLabel4 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel15 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel16 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel10 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel17 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelTitel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrHesabInfo As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine2 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents HeaderTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents HeaderTableRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents HeaderNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderDate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderDocument As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderService As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderUnit As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderNet As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderRate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderWage As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DetailTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents DetailTableRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents CellNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellDate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellDocument As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellService As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellEdges As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellQuantity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellUnit As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellNet As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellRate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellWage As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrLine1 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents XrTable3 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableTotal As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrLabel21 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents CountLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel14 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents WorkerTotalLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabelUserSing As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel3 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPageInfo1 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents XrLabel22 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel37 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrPageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents FatoraTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress_2 As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ReportTitle As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TechnicianName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FromDateText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ToDateText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UserName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents OperationCount As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents WorkerTotal As DevExpress.XtraReports.Parameters.Parameter
End Class
