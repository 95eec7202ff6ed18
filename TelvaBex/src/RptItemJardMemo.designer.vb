<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptItemJardMemo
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
        Me.components = New System.ComponentModel.Container()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.CategoryHeader = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.EvenRowStyle = New DevExpress.XtraReports.UI.XRControlStyle()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.LblCompany = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblCompany2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblCompanySub = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblCompanySub2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblAddress = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblAddress2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.HeaderLine = New DevExpress.XtraReports.UI.XRLine()
        Me.LblTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.InfoTable = New DevExpress.XtraReports.UI.XRTable()
        Me.InfoRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.InfoNumberCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoNumber = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoDateCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoDate = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoStatusCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoStatus = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.InfoSheetCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoSheet = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoStoreCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoStore = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoCostCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.InfoCost = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderTable = New DevExpress.XtraReports.UI.XRTable()
        Me.HeaderRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.HeaderNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderCode = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderItem = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderUnit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderExpiry = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderBook = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderCounted = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderDiff = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderCost = New DevExpress.XtraReports.UI.XRTableCell()
        Me.HeaderValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CategoryLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.DetailTable = New DevExpress.XtraReports.UI.XRTable()
        Me.DetailRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CellNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellCode = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellItem = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellUnit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellExpiry = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellBook = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellCounted = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellDiff = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellCost = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalsTable = New DevExpress.XtraReports.UI.XRTable()
        Me.TotalsRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.TotalCountCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalCount = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalShortageCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalShortage = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalSurplusCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalSurplus = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalNetCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalNet = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SignatureTable = New DevExpress.XtraReports.UI.XRTable()
        Me.SignatureSpaceRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.SignSpace1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SignSpace2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SignSpace3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SignSpace4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SignatureCaptionRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.SignStoreKeeper = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SignCommittee = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SignAccountant = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SignManager = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PageInfo = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.LblSilaBrand = New DevExpress.XtraReports.UI.XRLabel()
        CType(Me.InfoTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalsTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignatureTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.HeightF = 20.0!
        '
        'BottomMargin
        '
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.HeightF = 20.0!
        '
        'ReportHeader
        '
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.HeightF = 206.0!
        '
        'PageHeader
        '
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.HeightF = 30.0!
        '
        'CategoryHeader
        '
        Me.CategoryHeader.Name = "CategoryHeader"
        Me.CategoryHeader.HeightF = 28.0!
        Me.CategoryHeader.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Category", DevExpress.XtraReports.UI.XRColumnSortOrder.None)})
        '
        'Detail
        '
        Me.Detail.Name = "Detail"
        Me.Detail.HeightF = 24.0!
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.HeightF = 150.0!
        '
        'PageFooter
        '
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.HeightF = 26.0!
        '
        'EvenRowStyle
        '
        Me.EvenRowStyle.Name = "EvenRowStyle"
        Me.EvenRowStyle.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.EvenRowStyle.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        '
        'Logo
        '
        Me.Logo.Name = "Logo"
        Me.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.Logo.SizeF = New System.Drawing.SizeF(787.0!, 92.0!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        '
        'LblCompany
        '
        Me.LblCompany.Name = "LblCompany"
        Me.LblCompany.Font = New DevExpress.Drawing.DXFont("Segoe UI", 15.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCompany.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.LblCompany.SizeF = New System.Drawing.SizeF(400.0!, 34.0!)
        Me.LblCompany.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100.0!)
        Me.LblCompany.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblCompany.StylePriority.UseFont = False
        Me.LblCompany.StylePriority.UseTextAlignment = False
        '
        'LblCompany2
        '
        Me.LblCompany2.Name = "LblCompany2"
        Me.LblCompany2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 15.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCompany2.LocationFloat = New DevExpress.Utils.PointFloat(400.0!, 0!)
        Me.LblCompany2.SizeF = New System.Drawing.SizeF(387.0!, 34.0!)
        Me.LblCompany2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100.0!)
        Me.LblCompany2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.LblCompany2.StylePriority.UseFont = False
        Me.LblCompany2.StylePriority.UseTextAlignment = False
        '
        'LblCompanySub
        '
        Me.LblCompanySub.Name = "LblCompanySub"
        Me.LblCompanySub.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCompanySub.LocationFloat = New DevExpress.Utils.PointFloat(0!, 36.0!)
        Me.LblCompanySub.SizeF = New System.Drawing.SizeF(400.0!, 26.0!)
        Me.LblCompanySub.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100.0!)
        Me.LblCompanySub.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblCompanySub.StylePriority.UseFont = False
        Me.LblCompanySub.StylePriority.UseTextAlignment = False
        '
        'LblCompanySub2
        '
        Me.LblCompanySub2.Name = "LblCompanySub2"
        Me.LblCompanySub2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblCompanySub2.LocationFloat = New DevExpress.Utils.PointFloat(400.0!, 36.0!)
        Me.LblCompanySub2.SizeF = New System.Drawing.SizeF(387.0!, 26.0!)
        Me.LblCompanySub2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100.0!)
        Me.LblCompanySub2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.LblCompanySub2.StylePriority.UseFont = False
        Me.LblCompanySub2.StylePriority.UseTextAlignment = False
        '
        'LblAddress
        '
        Me.LblAddress.Name = "LblAddress"
        Me.LblAddress.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.LblAddress.LocationFloat = New DevExpress.Utils.PointFloat(0!, 64.0!)
        Me.LblAddress.SizeF = New System.Drawing.SizeF(400.0!, 24.0!)
        Me.LblAddress.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100.0!)
        Me.LblAddress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.LblAddress.StylePriority.UseFont = False
        Me.LblAddress.StylePriority.UseTextAlignment = False
        '
        'LblAddress2
        '
        Me.LblAddress2.Name = "LblAddress2"
        Me.LblAddress2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.LblAddress2.LocationFloat = New DevExpress.Utils.PointFloat(400.0!, 64.0!)
        Me.LblAddress2.SizeF = New System.Drawing.SizeF(387.0!, 24.0!)
        Me.LblAddress2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100.0!)
        Me.LblAddress2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.LblAddress2.StylePriority.UseFont = False
        Me.LblAddress2.StylePriority.UseTextAlignment = False
        '
        'HeaderLine
        '
        Me.HeaderLine.Name = "HeaderLine"
        Me.HeaderLine.LineWidth = 2.0!
        Me.HeaderLine.LocationFloat = New DevExpress.Utils.PointFloat(0!, 94.0!)
        Me.HeaderLine.SizeF = New System.Drawing.SizeF(787.0!, 6.0!)
        '
        'LblTitle
        '
        Me.LblTitle.Name = "LblTitle"
        Me.LblTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblTitle.LocationFloat = New DevExpress.Utils.PointFloat(0!, 104.0!)
        Me.LblTitle.SizeF = New System.Drawing.SizeF(787.0!, 40.0!)
        Me.LblTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblTitle.StylePriority.UseFont = False
        Me.LblTitle.StylePriority.UseTextAlignment = False
        Me.LblTitle.Text = "مذكرة جرد"
        Me.LblTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'InfoTable
        '
        Me.InfoTable.Name = "InfoTable"
        Me.InfoTable.LocationFloat = New DevExpress.Utils.PointFloat(0!, 150.0!)
        Me.InfoTable.SizeF = New System.Drawing.SizeF(787.0!, 48.0!)
        Me.InfoTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!)
        Me.InfoTable.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.InfoTable.BorderColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.InfoTable.StylePriority.UseFont = False
        Me.InfoTable.StylePriority.UseBorders = False
        Me.InfoTable.StylePriority.UseBorderColor = False
        Me.InfoTable.StylePriority.UseTextAlignment = False
        Me.InfoTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.InfoRow1, Me.InfoRow2})
        Me.InfoTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'InfoRow1
        '
        Me.InfoRow1.Name = "InfoRow1"
        Me.InfoRow1.HeightF = 24.0!
        Me.InfoRow1.Weight = 1.0R
        Me.InfoRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.InfoNumberCaption, Me.InfoNumber, Me.InfoDateCaption, Me.InfoDate, Me.InfoStatusCaption, Me.InfoStatus})
        '
        'InfoNumberCaption
        '
        Me.InfoNumberCaption.Name = "InfoNumberCaption"
        Me.InfoNumberCaption.Text = "رقم المذكرة"
        Me.InfoNumberCaption.Weight = 90.0R
        Me.InfoNumberCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.InfoNumberCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.InfoNumberCaption.StylePriority.UseBackColor = False
        Me.InfoNumberCaption.StylePriority.UseFont = False
        '
        'InfoNumber
        '
        Me.InfoNumber.Name = "InfoNumber"
        Me.InfoNumber.Weight = 172.0R
        '
        'InfoDateCaption
        '
        Me.InfoDateCaption.Name = "InfoDateCaption"
        Me.InfoDateCaption.Text = "التاريخ"
        Me.InfoDateCaption.Weight = 90.0R
        Me.InfoDateCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.InfoDateCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.InfoDateCaption.StylePriority.UseBackColor = False
        Me.InfoDateCaption.StylePriority.UseFont = False
        '
        'InfoDate
        '
        Me.InfoDate.Name = "InfoDate"
        Me.InfoDate.Weight = 172.0R
        '
        'InfoStatusCaption
        '
        Me.InfoStatusCaption.Name = "InfoStatusCaption"
        Me.InfoStatusCaption.Text = "الحالة"
        Me.InfoStatusCaption.Weight = 90.0R
        Me.InfoStatusCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.InfoStatusCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.InfoStatusCaption.StylePriority.UseBackColor = False
        Me.InfoStatusCaption.StylePriority.UseFont = False
        '
        'InfoStatus
        '
        Me.InfoStatus.Name = "InfoStatus"
        Me.InfoStatus.Weight = 173.0R
        '
        'InfoRow2
        '
        Me.InfoRow2.Name = "InfoRow2"
        Me.InfoRow2.HeightF = 24.0!
        Me.InfoRow2.Weight = 1.0R
        Me.InfoRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.InfoSheetCaption, Me.InfoSheet, Me.InfoStoreCaption, Me.InfoStore, Me.InfoCostCaption, Me.InfoCost})
        '
        'InfoSheetCaption
        '
        Me.InfoSheetCaption.Name = "InfoSheetCaption"
        Me.InfoSheetCaption.Text = "الدفتر"
        Me.InfoSheetCaption.Weight = 90.0R
        Me.InfoSheetCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.InfoSheetCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.InfoSheetCaption.StylePriority.UseBackColor = False
        Me.InfoSheetCaption.StylePriority.UseFont = False
        '
        'InfoSheet
        '
        Me.InfoSheet.Name = "InfoSheet"
        Me.InfoSheet.Weight = 172.0R
        '
        'InfoStoreCaption
        '
        Me.InfoStoreCaption.Name = "InfoStoreCaption"
        Me.InfoStoreCaption.Text = "المخزن"
        Me.InfoStoreCaption.Weight = 90.0R
        Me.InfoStoreCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.InfoStoreCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.InfoStoreCaption.StylePriority.UseBackColor = False
        Me.InfoStoreCaption.StylePriority.UseFont = False
        '
        'InfoStore
        '
        Me.InfoStore.Name = "InfoStore"
        Me.InfoStore.Weight = 172.0R
        '
        'InfoCostCaption
        '
        Me.InfoCostCaption.Name = "InfoCostCaption"
        Me.InfoCostCaption.Text = "مركز التكلفة"
        Me.InfoCostCaption.Weight = 90.0R
        Me.InfoCostCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.InfoCostCaption.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.InfoCostCaption.StylePriority.UseBackColor = False
        Me.InfoCostCaption.StylePriority.UseFont = False
        '
        'InfoCost
        '
        Me.InfoCost.Name = "InfoCost"
        Me.InfoCost.Weight = 173.0R
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.Logo, Me.LblCompany, Me.LblCompany2, Me.LblCompanySub, Me.LblCompanySub2, Me.LblAddress, Me.LblAddress2, Me.HeaderLine, Me.LblTitle, Me.InfoTable})
        '
        'HeaderTable
        '
        Me.HeaderTable.Name = "HeaderTable"
        Me.HeaderTable.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.HeaderTable.SizeF = New System.Drawing.SizeF(787.0!, 30.0!)
        Me.HeaderTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.HeaderTable.BackColor = System.Drawing.Color.WhiteSmoke
        Me.HeaderTable.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.HeaderTable.BorderColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(166, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.HeaderTable.StylePriority.UseFont = False
        Me.HeaderTable.StylePriority.UseBackColor = False
        Me.HeaderTable.StylePriority.UseBorders = False
        Me.HeaderTable.StylePriority.UseBorderColor = False
        Me.HeaderTable.StylePriority.UseTextAlignment = False
        Me.HeaderTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.HeaderRow})
        Me.HeaderTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'HeaderRow
        '
        Me.HeaderRow.Name = "HeaderRow"
        Me.HeaderRow.HeightF = 30.0!
        Me.HeaderRow.Weight = 1.0R
        Me.HeaderRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.HeaderNo, Me.HeaderCode, Me.HeaderItem, Me.HeaderUnit, Me.HeaderExpiry, Me.HeaderBook, Me.HeaderCounted, Me.HeaderDiff, Me.HeaderCost, Me.HeaderValue})
        '
        'HeaderNo
        '
        Me.HeaderNo.Name = "HeaderNo"
        Me.HeaderNo.Text = "م"
        Me.HeaderNo.Weight = 30.0R
        '
        'HeaderCode
        '
        Me.HeaderCode.Name = "HeaderCode"
        Me.HeaderCode.Text = "الكود"
        Me.HeaderCode.Weight = 70.0R
        '
        'HeaderItem
        '
        Me.HeaderItem.Name = "HeaderItem"
        Me.HeaderItem.Text = "الصنف"
        Me.HeaderItem.Weight = 205.0R
        '
        'HeaderUnit
        '
        Me.HeaderUnit.Name = "HeaderUnit"
        Me.HeaderUnit.Text = "الوحدة"
        Me.HeaderUnit.Weight = 55.0R
        '
        'HeaderExpiry
        '
        Me.HeaderExpiry.Name = "HeaderExpiry"
        Me.HeaderExpiry.Text = "الصلاحية"
        Me.HeaderExpiry.Weight = 70.0R
        '
        'HeaderBook
        '
        Me.HeaderBook.Name = "HeaderBook"
        Me.HeaderBook.Text = "الدفتري"
        Me.HeaderBook.Weight = 65.0R
        '
        'HeaderCounted
        '
        Me.HeaderCounted.Name = "HeaderCounted"
        Me.HeaderCounted.Text = "المعدود"
        Me.HeaderCounted.Weight = 65.0R
        '
        'HeaderDiff
        '
        Me.HeaderDiff.Name = "HeaderDiff"
        Me.HeaderDiff.Text = "الفرق"
        Me.HeaderDiff.Weight = 60.0R
        '
        'HeaderCost
        '
        Me.HeaderCost.Name = "HeaderCost"
        Me.HeaderCost.Text = "التكلفة"
        Me.HeaderCost.Weight = 75.0R
        '
        'HeaderValue
        '
        Me.HeaderValue.Name = "HeaderValue"
        Me.HeaderValue.Text = "قيمة الفرق"
        Me.HeaderValue.Weight = 92.0R
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.HeaderTable})
        '
        'CategoryLabel
        '
        Me.CategoryLabel.Name = "CategoryLabel"
        Me.CategoryLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'الفئة: ' + [Category]")})
        Me.CategoryLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CategoryLabel.LocationFloat = New DevExpress.Utils.PointFloat(0!, 2.0!)
        Me.CategoryLabel.SizeF = New System.Drawing.SizeF(787.0!, 24.0!)
        Me.CategoryLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.CategoryLabel.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.CategoryLabel.StylePriority.UseFont = False
        Me.CategoryLabel.StylePriority.UseBorders = False
        Me.CategoryLabel.StylePriority.UseTextAlignment = False
        Me.CategoryLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'CategoryHeader
        '
        Me.CategoryHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.CategoryLabel})
        '
        'DetailTable
        '
        Me.DetailTable.Name = "DetailTable"
        Me.DetailTable.LocationFloat = New DevExpress.Utils.PointFloat(0!, 0!)
        Me.DetailTable.SizeF = New System.Drawing.SizeF(787.0!, 24.0!)
        Me.DetailTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.DetailTable.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.DetailTable.BorderColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.DetailTable.EvenStyleName = "EvenRowStyle"
        Me.DetailTable.StylePriority.UseFont = False
        Me.DetailTable.StylePriority.UseBorders = False
        Me.DetailTable.StylePriority.UseBorderColor = False
        Me.DetailTable.StylePriority.UseTextAlignment = False
        Me.DetailTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.DetailRow})
        Me.DetailTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'DetailRow
        '
        Me.DetailRow.Name = "DetailRow"
        Me.DetailRow.HeightF = 24.0!
        Me.DetailRow.Weight = 1.0R
        Me.DetailRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellNo, Me.CellCode, Me.CellItem, Me.CellUnit, Me.CellExpiry, Me.CellBook, Me.CellCounted, Me.CellDiff, Me.CellCost, Me.CellValue})
        '
        'CellNo
        '
        Me.CellNo.Name = "CellNo"
        Me.CellNo.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[RowNo]")})
        Me.CellNo.Weight = 30.0R
        '
        'CellCode
        '
        Me.CellCode.Name = "CellCode"
        Me.CellCode.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemCode]")})
        Me.CellCode.Weight = 70.0R
        '
        'CellItem
        '
        Me.CellItem.Name = "CellItem"
        Me.CellItem.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        Me.CellItem.Weight = 205.0R
        Me.CellItem.Multiline = True
        Me.CellItem.WordWrap = True
        Me.CellItem.CanGrow = True
        Me.CellItem.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100.0!)
        Me.CellItem.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Me.CellItem.StylePriority.UsePadding = False
        Me.CellItem.StylePriority.UseTextAlignment = False
        '
        'CellUnit
        '
        Me.CellUnit.Name = "CellUnit"
        Me.CellUnit.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitName]")})
        Me.CellUnit.Weight = 55.0R
        '
        'CellExpiry
        '
        Me.CellExpiry.Name = "CellExpiry"
        Me.CellExpiry.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ExpiryText]")})
        Me.CellExpiry.Weight = 70.0R
        '
        'CellBook
        '
        Me.CellBook.Name = "CellBook"
        Me.CellBook.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BookText]")})
        Me.CellBook.Weight = 65.0R
        '
        'CellCounted
        '
        Me.CellCounted.Name = "CellCounted"
        Me.CellCounted.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CountedText]")})
        Me.CellCounted.Weight = 65.0R
        Me.CellCounted.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CellCounted.StylePriority.UseFont = False
        '
        'CellDiff
        '
        Me.CellDiff.Name = "CellDiff"
        Me.CellDiff.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DiffText]")})
        Me.CellDiff.Weight = 60.0R
        '
        'CellCost
        '
        Me.CellCost.Name = "CellCost"
        Me.CellCost.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CostText]")})
        Me.CellCost.Weight = 75.0R
        '
        'CellValue
        '
        Me.CellValue.Name = "CellValue"
        Me.CellValue.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ValueText]")})
        Me.CellValue.Weight = 92.0R
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.DetailTable})
        '
        'TotalsTable
        '
        Me.TotalsTable.Name = "TotalsTable"
        Me.TotalsTable.LocationFloat = New DevExpress.Utils.PointFloat(0!, 10.0!)
        Me.TotalsTable.SizeF = New System.Drawing.SizeF(787.0!, 28.0!)
        Me.TotalsTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.TotalsTable.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.TotalsTable.BorderColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(166, Byte), Integer), CType(CType(176, Byte), Integer))
        Me.TotalsTable.StylePriority.UseFont = False
        Me.TotalsTable.StylePriority.UseBorders = False
        Me.TotalsTable.StylePriority.UseBorderColor = False
        Me.TotalsTable.StylePriority.UseTextAlignment = False
        Me.TotalsTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.TotalsRow})
        Me.TotalsTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'TotalsRow
        '
        Me.TotalsRow.Name = "TotalsRow"
        Me.TotalsRow.HeightF = 28.0!
        Me.TotalsRow.Weight = 1.0R
        Me.TotalsRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.TotalCountCaption, Me.TotalCount, Me.TotalShortageCaption, Me.TotalShortage, Me.TotalSurplusCaption, Me.TotalSurplus, Me.TotalNetCaption, Me.TotalNet})
        '
        'TotalCountCaption
        '
        Me.TotalCountCaption.Name = "TotalCountCaption"
        Me.TotalCountCaption.Text = "عدد الأصناف"
        Me.TotalCountCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TotalCountCaption.StylePriority.UseBackColor = False
        Me.TotalCountCaption.Weight = 100.0R
        '
        'TotalCount
        '
        Me.TotalCount.Name = "TotalCount"
        Me.TotalCount.Weight = 96.0R
        '
        'TotalShortageCaption
        '
        Me.TotalShortageCaption.Name = "TotalShortageCaption"
        Me.TotalShortageCaption.Text = "العجز"
        Me.TotalShortageCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TotalShortageCaption.StylePriority.UseBackColor = False
        Me.TotalShortageCaption.Weight = 80.0R
        '
        'TotalShortage
        '
        Me.TotalShortage.Name = "TotalShortage"
        Me.TotalShortage.Weight = 117.0R
        '
        'TotalSurplusCaption
        '
        Me.TotalSurplusCaption.Name = "TotalSurplusCaption"
        Me.TotalSurplusCaption.Text = "الزيادة"
        Me.TotalSurplusCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TotalSurplusCaption.StylePriority.UseBackColor = False
        Me.TotalSurplusCaption.Weight = 80.0R
        '
        'TotalSurplus
        '
        Me.TotalSurplus.Name = "TotalSurplus"
        Me.TotalSurplus.Weight = 117.0R
        '
        'TotalNetCaption
        '
        Me.TotalNetCaption.Name = "TotalNetCaption"
        Me.TotalNetCaption.Text = "الصافي"
        Me.TotalNetCaption.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TotalNetCaption.StylePriority.UseBackColor = False
        Me.TotalNetCaption.Weight = 80.0R
        '
        'TotalNet
        '
        Me.TotalNet.Name = "TotalNet"
        Me.TotalNet.Weight = 117.0R
        '
        'SignatureTable
        '
        Me.SignatureTable.Name = "SignatureTable"
        Me.SignatureTable.LocationFloat = New DevExpress.Utils.PointFloat(0!, 62.0!)
        Me.SignatureTable.SizeF = New System.Drawing.SizeF(787.0!, 76.0!)
        Me.SignatureTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SignatureTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.SignatureCaptionRow, Me.SignatureSpaceRow})
        Me.SignatureTable.StylePriority.UseFont = False
        Me.SignatureTable.StylePriority.UseTextAlignment = False
        Me.SignatureTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'SignatureSpaceRow
        '
        Me.SignatureSpaceRow.Name = "SignatureSpaceRow"
        Me.SignatureSpaceRow.HeightF = 50.0!
        Me.SignatureSpaceRow.Weight = 50.0R
        Me.SignatureSpaceRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.SignSpace1, Me.SignSpace2, Me.SignSpace3, Me.SignSpace4})
        '
        'SignatureCaptionRow
        '
        Me.SignatureCaptionRow.Name = "SignatureCaptionRow"
        Me.SignatureCaptionRow.HeightF = 26.0!
        Me.SignatureCaptionRow.Weight = 26.0R
        Me.SignatureCaptionRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.SignStoreKeeper, Me.SignCommittee, Me.SignAccountant, Me.SignManager})
        '
        'SignStoreKeeper
        '
        Me.SignStoreKeeper.Name = "SignStoreKeeper"
        Me.SignStoreKeeper.Text = "أمين المخزن"
        Me.SignStoreKeeper.Weight = 1.0R
        '
        'SignCommittee
        '
        Me.SignCommittee.Name = "SignCommittee"
        Me.SignCommittee.Text = "لجنة الجرد"
        Me.SignCommittee.Weight = 1.0R
        '
        'SignAccountant
        '
        Me.SignAccountant.Name = "SignAccountant"
        Me.SignAccountant.Text = "المحاسب"
        Me.SignAccountant.Weight = 1.0R
        '
        'SignManager
        '
        Me.SignManager.Name = "SignManager"
        Me.SignManager.Text = "المدير"
        Me.SignManager.Weight = 1.0R
        '
        'SignSpace1
        '
        Me.SignSpace1.Name = "SignSpace1"
        Me.SignSpace1.Weight = 1.0R
        Me.SignSpace1.Text = "........................"
        '
        'SignSpace2
        '
        Me.SignSpace2.Name = "SignSpace2"
        Me.SignSpace2.Weight = 1.0R
        Me.SignSpace2.Text = "........................"
        '
        'SignSpace3
        '
        Me.SignSpace3.Name = "SignSpace3"
        Me.SignSpace3.Weight = 1.0R
        Me.SignSpace3.Text = "........................"
        '
        'SignSpace4
        '
        Me.SignSpace4.Name = "SignSpace4"
        Me.SignSpace4.Weight = 1.0R
        Me.SignSpace4.Text = "........................"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.TotalsTable, Me.SignatureTable})
        '
        'PageInfo
        '
        Me.PageInfo.Name = "PageInfo"
        Me.PageInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.PageInfo.LocationFloat = New DevExpress.Utils.PointFloat(587.0!, 4.0!)
        Me.PageInfo.SizeF = New System.Drawing.SizeF(200.0!, 18.0!)
        Me.PageInfo.TextFormatString = "صفحة {0} من {1}"
        Me.PageInfo.StylePriority.UseFont = False
        Me.PageInfo.StylePriority.UseTextAlignment = False
        Me.PageInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'LblSilaBrand
        '
        Me.LblSilaBrand.Name = "LblSilaBrand"
        Me.LblSilaBrand.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.LblSilaBrand.LocationFloat = New DevExpress.Utils.PointFloat(0!, 4.0!)
        Me.LblSilaBrand.SizeF = New System.Drawing.SizeF(580.0!, 18.0!)
        Me.LblSilaBrand.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblSilaBrand.StylePriority.UseFont = False
        Me.LblSilaBrand.StylePriority.UseTextAlignment = False
        Me.LblSilaBrand.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PageInfo, Me.LblSilaBrand})
        '
        'RptItemJardMemo
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.PageHeader, Me.CategoryHeader, Me.Detail, Me.ReportFooter, Me.PageFooter})
        Me.StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {Me.EvenRowStyle})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(20.0!, 20.0!, 20.0!, 20.0!)
        Me.PageWidth = 827
        Me.PageHeight = 1169
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Landscape = False
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        CType(Me.SignatureTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalsTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents CategoryHeader As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents EvenRowStyle As DevExpress.XtraReports.UI.XRControlStyle
    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents LblCompany As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblCompany2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblCompanySub As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblCompanySub2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAddress As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblAddress2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents HeaderLine As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents LblTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents InfoTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents InfoRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents InfoNumberCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoNumber As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoDateCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoDate As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoStatusCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoStatus As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents InfoSheetCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoSheet As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoStoreCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoStore As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoCostCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents InfoCost As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents HeaderRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents HeaderNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderCode As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderItem As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderUnit As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderExpiry As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderBook As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderCounted As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderDiff As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderCost As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents HeaderValue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CategoryLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DetailTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents DetailRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents CellNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellCode As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellItem As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellUnit As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellExpiry As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellBook As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellCounted As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellDiff As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellCost As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellValue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalsTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents TotalsRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TotalCountCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalCount As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalShortageCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalShortage As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalSurplusCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalSurplus As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalNetCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalNet As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SignatureTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents SignatureSpaceRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SignSpace1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SignSpace2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SignSpace3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SignSpace4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SignatureCaptionRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SignStoreKeeper As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SignCommittee As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SignAccountant As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SignManager As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PageInfo As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents LblSilaBrand As DevExpress.XtraReports.UI.XRLabel

End Class
