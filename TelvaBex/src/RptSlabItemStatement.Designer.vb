<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptSlabItemStatement
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the DevExpress Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the DevExpress Component Designer
    'It can be modified using the DevExpress Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.GroupHeader1 = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.GroupFooter1 = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.CompanyLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.AddressLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.TitleLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.ItemTable = New DevExpress.XtraReports.UI.XRTable()
        Me.ItemCaptionRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.ItemNumberCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ItemCodeCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ItemNameCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DateCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ItemValueRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.ItemNumberCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ItemCodeCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ItemNameCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DateCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackTitleTable = New DevExpress.XtraReports.UI.XRTable()
        Me.PackTitleRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.PackNameCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackCountCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ColumnsTable = New DevExpress.XtraReports.UI.XRTable()
        Me.ColumnsRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.SequenceHeader = New DevExpress.XtraReports.UI.XRTableCell()
        Me.BarcodeHeader = New DevExpress.XtraReports.UI.XRTableCell()
        Me.LengthHeader = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WidthHeader = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AreaHeader = New DevExpress.XtraReports.UI.XRTableCell()
        Me.StatusHeader = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DetailTable = New DevExpress.XtraReports.UI.XRTable()
        Me.DetailRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.SequenceCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.BarcodeCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.LengthCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.WidthCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AreaCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.StatusCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackFooterTable = New DevExpress.XtraReports.UI.XRTable()
        Me.PackUnsoldRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.PackUnsoldCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackUnsoldCountCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackUnsoldAreaCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackSoldRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.PackSoldCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackSoldCountCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackSoldAreaCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackTotalRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.PackTotalCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackTotalCountCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackTotalAreaCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalsTitleLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.ItemTotalsTable = New DevExpress.XtraReports.UI.XRTable()
        Me.PackCountRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.PackCountCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackCountValueCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.PackCountBlankCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.UnsoldTotalRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.UnsoldTotalCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.UnsoldTotalCountCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.UnsoldTotalAreaCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SoldTotalRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.SoldTotalCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SoldTotalCountCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SoldTotalAreaCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GrandTotalRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.GrandTotalCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GrandTotalCountCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.GrandTotalAreaCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CentimeterNoteLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageNumberInfo = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.LblVelratoBrand = New DevExpress.XtraReports.UI.XRLabel()
        Me.UserLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportCompany = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportAddress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ReportUser = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ItemNumberText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ItemCodeText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.ItemNameText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PrintDateText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.PackCountValue = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UnsoldCountValue = New DevExpress.XtraReports.Parameters.Parameter()
        Me.UnsoldAreaText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SoldCountValue = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SoldAreaText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TotalCountValue = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TotalAreaText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.CentimeterRowCount = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.ItemTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PackTitleTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnsTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PackFooterTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemTotalsTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.HeightF = 30.0!
        '
        'BottomMargin
        '
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.HeightF = 30.0!
        '
        'ReportHeader
        '
        Me.ReportHeader.Name = "ReportHeader"
        Me.ReportHeader.HeightF = 152.0!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.HeightF = 62.0!
        Me.GroupHeader1.RepeatEveryPage = True
        Me.GroupHeader1.GroupFields.AddRange(New DevExpress.XtraReports.UI.GroupField() {New DevExpress.XtraReports.UI.GroupField("Pack", DevExpress.XtraReports.UI.XRColumnSortOrder.None)})
        '
        'Detail
        '
        Me.Detail.Name = "Detail"
        Me.Detail.HeightF = 24.0!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Name = "GroupFooter1"
        Me.GroupFooter1.HeightF = 84.0!
        Me.GroupFooter1.KeepTogether = True
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.HeightF = 170.0!
        Me.ReportFooter.KeepTogether = True
        '
        'PageFooter
        '
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.HeightF = 28.0!
        '
        'ReportCompany
        '
        Me.ReportCompany.Name = "ReportCompany"
        Me.ReportCompany.Visible = False
        Me.ReportCompany.Type = GetType(String)
        Me.ReportCompany.Value = String.Empty
        '
        'ReportAddress
        '
        Me.ReportAddress.Name = "ReportAddress"
        Me.ReportAddress.Visible = False
        Me.ReportAddress.Type = GetType(String)
        Me.ReportAddress.Value = String.Empty
        '
        'ReportUser
        '
        Me.ReportUser.Name = "ReportUser"
        Me.ReportUser.Visible = False
        Me.ReportUser.Type = GetType(String)
        Me.ReportUser.Value = String.Empty
        '
        'ItemNumberText
        '
        Me.ItemNumberText.Name = "ItemNumberText"
        Me.ItemNumberText.Visible = False
        Me.ItemNumberText.Type = GetType(String)
        Me.ItemNumberText.Value = String.Empty
        '
        'ItemCodeText
        '
        Me.ItemCodeText.Name = "ItemCodeText"
        Me.ItemCodeText.Visible = False
        Me.ItemCodeText.Type = GetType(String)
        Me.ItemCodeText.Value = String.Empty
        '
        'ItemNameText
        '
        Me.ItemNameText.Name = "ItemNameText"
        Me.ItemNameText.Visible = False
        Me.ItemNameText.Type = GetType(String)
        Me.ItemNameText.Value = String.Empty
        '
        'PrintDateText
        '
        Me.PrintDateText.Name = "PrintDateText"
        Me.PrintDateText.Visible = False
        Me.PrintDateText.Type = GetType(String)
        Me.PrintDateText.Value = String.Empty
        '
        'PackCountValue
        '
        Me.PackCountValue.Name = "PackCountValue"
        Me.PackCountValue.Visible = False
        Me.PackCountValue.Type = GetType(Integer)
        Me.PackCountValue.Value = 0
        '
        'UnsoldCountValue
        '
        Me.UnsoldCountValue.Name = "UnsoldCountValue"
        Me.UnsoldCountValue.Visible = False
        Me.UnsoldCountValue.Type = GetType(Integer)
        Me.UnsoldCountValue.Value = 0
        '
        'UnsoldAreaText
        '
        Me.UnsoldAreaText.Name = "UnsoldAreaText"
        Me.UnsoldAreaText.Visible = False
        Me.UnsoldAreaText.Type = GetType(String)
        Me.UnsoldAreaText.Value = String.Empty
        '
        'SoldCountValue
        '
        Me.SoldCountValue.Name = "SoldCountValue"
        Me.SoldCountValue.Visible = False
        Me.SoldCountValue.Type = GetType(Integer)
        Me.SoldCountValue.Value = 0
        '
        'SoldAreaText
        '
        Me.SoldAreaText.Name = "SoldAreaText"
        Me.SoldAreaText.Visible = False
        Me.SoldAreaText.Type = GetType(String)
        Me.SoldAreaText.Value = String.Empty
        '
        'TotalCountValue
        '
        Me.TotalCountValue.Name = "TotalCountValue"
        Me.TotalCountValue.Visible = False
        Me.TotalCountValue.Type = GetType(Integer)
        Me.TotalCountValue.Value = 0
        '
        'TotalAreaText
        '
        Me.TotalAreaText.Name = "TotalAreaText"
        Me.TotalAreaText.Visible = False
        Me.TotalAreaText.Type = GetType(String)
        Me.TotalAreaText.Value = String.Empty
        '
        'CentimeterRowCount
        '
        Me.CentimeterRowCount.Name = "CentimeterRowCount"
        Me.CentimeterRowCount.Visible = False
        Me.CentimeterRowCount.Type = GetType(Integer)
        Me.CentimeterRowCount.Value = 0
        '
        'CompanyLabel
        '
        Me.CompanyLabel.Name = "CompanyLabel"
        Me.CompanyLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.CompanyLabel.SizeF = New System.Drawing.SizeF(767.0!, 30.0!)
        Me.CompanyLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 15.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CompanyLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CompanyLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        Me.CompanyLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportCompany")})
        '
        'AddressLabel
        '
        Me.AddressLabel.Name = "AddressLabel"
        Me.AddressLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 30.0!)
        Me.AddressLabel.SizeF = New System.Drawing.SizeF(767.0!, 22.0!)
        Me.AddressLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.AddressLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AddressLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        Me.AddressLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ReportAddress")})
        '
        'TitleLabel
        '
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 58.0!)
        Me.TitleLabel.SizeF = New System.Drawing.SizeF(767.0!, 30.0!)
        Me.TitleLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.TitleLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.TitleLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        Me.TitleLabel.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.TitleLabel.BorderWidth = 1.5!
        Me.TitleLabel.Text = "كشف أبعاد وإجمالي الصنف"
        '
        'ItemTable
        '
        Me.ItemTable.Name = "ItemTable"
        Me.ItemTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 98.0!)
        Me.ItemTable.SizeF = New System.Drawing.SizeF(767.0!, 48.0!)
        Me.ItemTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.ItemCaptionRow, Me.ItemValueRow})
        Me.ItemTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.ItemTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.ItemTable.BorderWidth = 0.5!
        Me.ItemTable.BorderColor = System.Drawing.Color.Silver
        Me.ItemTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 2, 2, 100.0!)
        Me.ItemTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        '
        'ItemCaptionRow
        '
        Me.ItemCaptionRow.Name = "ItemCaptionRow"
        Me.ItemCaptionRow.Weight = 1.0R
        Me.ItemCaptionRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.ItemCaptionRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ItemCaptionRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.ItemNumberCaption, Me.ItemCodeCaption, Me.ItemNameCaption, Me.DateCaption})
        '
        'ItemNumberCaption
        '
        Me.ItemNumberCaption.Name = "ItemNumberCaption"
        Me.ItemNumberCaption.Weight = 120.0R
        Me.ItemNumberCaption.Text = "رقم الصنف"
        '
        'ItemCodeCaption
        '
        Me.ItemCodeCaption.Name = "ItemCodeCaption"
        Me.ItemCodeCaption.Weight = 150.0R
        Me.ItemCodeCaption.Text = "كود الصنف"
        '
        'ItemNameCaption
        '
        Me.ItemNameCaption.Name = "ItemNameCaption"
        Me.ItemNameCaption.Weight = 347.0R
        Me.ItemNameCaption.Text = "الصنف"
        '
        'DateCaption
        '
        Me.DateCaption.Name = "DateCaption"
        Me.DateCaption.Weight = 150.0R
        Me.DateCaption.Text = "التاريخ"
        '
        'ItemValueRow
        '
        Me.ItemValueRow.Name = "ItemValueRow"
        Me.ItemValueRow.Weight = 1.0R
        Me.ItemValueRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.ItemNumberCell, Me.ItemCodeCell, Me.ItemNameCell, Me.DateCell})
        '
        'ItemNumberCell
        '
        Me.ItemNumberCell.Name = "ItemNumberCell"
        Me.ItemNumberCell.Weight = 120.0R
        Me.ItemNumberCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemNumberText")})
        '
        'ItemCodeCell
        '
        Me.ItemCodeCell.Name = "ItemCodeCell"
        Me.ItemCodeCell.Weight = 150.0R
        Me.ItemCodeCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.ItemCodeCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemCodeText")})
        '
        'ItemNameCell
        '
        Me.ItemNameCell.Name = "ItemNameCell"
        Me.ItemNameCell.Weight = 347.0R
        Me.ItemNameCell.Multiline = True
        Me.ItemNameCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?ItemNameText")})
        '
        'DateCell
        '
        Me.DateCell.Name = "DateCell"
        Me.DateCell.Weight = 150.0R
        Me.DateCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.DateCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?PrintDateText")})
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.CompanyLabel, Me.AddressLabel, Me.TitleLabel, Me.ItemTable})
        '
        'PackTitleTable
        '
        Me.PackTitleTable.Name = "PackTitleTable"
        Me.PackTitleTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 8.0!)
        Me.PackTitleTable.SizeF = New System.Drawing.SizeF(767.0!, 26.0!)
        Me.PackTitleTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.PackTitleRow})
        Me.PackTitleTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.PackTitleTable.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.PackTitleTable.BorderWidth = 1.5!
        Me.PackTitleTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 2, 2, 100.0!)
        Me.PackTitleTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        '
        'PackTitleRow
        '
        Me.PackTitleRow.Name = "PackTitleRow"
        Me.PackTitleRow.Weight = 1.0R
        Me.PackTitleRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.PackNameCell, Me.PackCountCell})
        '
        'PackNameCell
        '
        Me.PackNameCell.Name = "PackNameCell"
        Me.PackNameCell.Weight = 467.0R
        Me.PackNameCell.TextFormatString = "الحزمة: {0}"
        Me.PackNameCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Pack]")})
        '
        'PackCountCell
        '
        Me.PackCountCell.Name = "PackCountCell"
        Me.PackCountCell.Weight = 300.0R
        Me.PackCountCell.TextFormatString = "عدد الألواح: {0}"
        Me.PackCountCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PackTotalCount]")})
        '
        'ColumnsTable
        '
        Me.ColumnsTable.Name = "ColumnsTable"
        Me.ColumnsTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 36.0!)
        Me.ColumnsTable.SizeF = New System.Drawing.SizeF(767.0!, 26.0!)
        Me.ColumnsTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.ColumnsRow})
        Me.ColumnsTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.ColumnsTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.ColumnsTable.BorderWidth = 0.5!
        Me.ColumnsTable.BorderColor = System.Drawing.Color.Silver
        Me.ColumnsTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 2, 2, 100.0!)
        Me.ColumnsTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.ColumnsTable.BackColor = System.Drawing.Color.WhiteSmoke
        '
        'ColumnsRow
        '
        Me.ColumnsRow.Name = "ColumnsRow"
        Me.ColumnsRow.Weight = 1.0R
        Me.ColumnsRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.SequenceHeader, Me.BarcodeHeader, Me.LengthHeader, Me.WidthHeader, Me.AreaHeader, Me.StatusHeader})
        '
        'SequenceHeader
        '
        Me.SequenceHeader.Name = "SequenceHeader"
        Me.SequenceHeader.Weight = 50.0R
        Me.SequenceHeader.Text = "#"
        '
        'BarcodeHeader
        '
        Me.BarcodeHeader.Name = "BarcodeHeader"
        Me.BarcodeHeader.Weight = 227.0R
        Me.BarcodeHeader.Text = "الباركود"
        '
        'LengthHeader
        '
        Me.LengthHeader.Name = "LengthHeader"
        Me.LengthHeader.Weight = 110.0R
        Me.LengthHeader.Text = "الطول (م)"
        '
        'WidthHeader
        '
        Me.WidthHeader.Name = "WidthHeader"
        Me.WidthHeader.Weight = 110.0R
        Me.WidthHeader.Text = "العرض (م)"
        '
        'AreaHeader
        '
        Me.AreaHeader.Name = "AreaHeader"
        Me.AreaHeader.Weight = 120.0R
        Me.AreaHeader.Text = "المساحة (م²)"
        '
        'StatusHeader
        '
        Me.StatusHeader.Name = "StatusHeader"
        Me.StatusHeader.Weight = 150.0R
        Me.StatusHeader.Text = "الحالة"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PackTitleTable, Me.ColumnsTable})
        '
        'DetailTable
        '
        Me.DetailTable.Name = "DetailTable"
        Me.DetailTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.DetailTable.SizeF = New System.Drawing.SizeF(767.0!, 24.0!)
        Me.DetailTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.DetailRow})
        Me.DetailTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DetailTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DetailTable.BorderWidth = 0.5!
        Me.DetailTable.BorderColor = System.Drawing.Color.Silver
        Me.DetailTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 2, 2, 100.0!)
        Me.DetailTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        '
        'DetailRow
        '
        Me.DetailRow.Name = "DetailRow"
        Me.DetailRow.Weight = 1.0R
        Me.DetailRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.SequenceCell, Me.BarcodeCell, Me.LengthCell, Me.WidthCell, Me.AreaCell, Me.StatusCell})
        '
        'SequenceCell
        '
        Me.SequenceCell.Name = "SequenceCell"
        Me.SequenceCell.Weight = 50.0R
        Me.SequenceCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sequence]")})
        '
        'BarcodeCell
        '
        Me.BarcodeCell.Name = "BarcodeCell"
        Me.BarcodeCell.Weight = 227.0R
        Me.BarcodeCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.BarcodeCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemBarcode]")})
        '
        'LengthCell
        '
        Me.LengthCell.Name = "LengthCell"
        Me.LengthCell.Weight = 110.0R
        Me.LengthCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[LengthText]")})
        '
        'WidthCell
        '
        Me.WidthCell.Name = "WidthCell"
        Me.WidthCell.Weight = 110.0R
        Me.WidthCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[WidthText]")})
        '
        'AreaCell
        '
        Me.AreaCell.Name = "AreaCell"
        Me.AreaCell.Weight = 120.0R
        Me.AreaCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[AreaText]")})
        '
        'StatusCell
        '
        Me.StatusCell.Name = "StatusCell"
        Me.StatusCell.Weight = 150.0R
        Me.StatusCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[StatusText]")})
        '
        'Detail
        '
        Me.Detail.Controls.Add(Me.DetailTable)
        '
        'PackFooterTable
        '
        Me.PackFooterTable.Name = "PackFooterTable"
        Me.PackFooterTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 6.0!)
        Me.PackFooterTable.SizeF = New System.Drawing.SizeF(767.0!, 72.0!)
        Me.PackFooterTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.PackUnsoldRow, Me.PackSoldRow, Me.PackTotalRow})
        Me.PackFooterTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.PackFooterTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.PackFooterTable.BorderWidth = 0.5!
        Me.PackFooterTable.BorderColor = System.Drawing.Color.Silver
        Me.PackFooterTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 2, 2, 100.0!)
        Me.PackFooterTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        '
        'PackUnsoldRow
        '
        Me.PackUnsoldRow.Name = "PackUnsoldRow"
        Me.PackUnsoldRow.Weight = 1.0R
        Me.PackUnsoldRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.PackUnsoldCaption, Me.PackUnsoldCountCell, Me.PackUnsoldAreaCell})
        '
        'PackUnsoldCaption
        '
        Me.PackUnsoldCaption.Name = "PackUnsoldCaption"
        Me.PackUnsoldCaption.Weight = 387.0R
        Me.PackUnsoldCaption.Text = "غير مباع"
        '
        'PackUnsoldCountCell
        '
        Me.PackUnsoldCountCell.Name = "PackUnsoldCountCell"
        Me.PackUnsoldCountCell.Weight = 230.0R
        Me.PackUnsoldCountCell.TextFormatString = "{0} لوح"
        Me.PackUnsoldCountCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PackUnsoldCount]")})
        '
        'PackUnsoldAreaCell
        '
        Me.PackUnsoldAreaCell.Name = "PackUnsoldAreaCell"
        Me.PackUnsoldAreaCell.Weight = 150.0R
        Me.PackUnsoldAreaCell.TextFormatString = "{0} م²"
        Me.PackUnsoldAreaCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PackUnsoldAreaText]")})
        '
        'PackSoldRow
        '
        Me.PackSoldRow.Name = "PackSoldRow"
        Me.PackSoldRow.Weight = 1.0R
        Me.PackSoldRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.PackSoldCaption, Me.PackSoldCountCell, Me.PackSoldAreaCell})
        '
        'PackSoldCaption
        '
        Me.PackSoldCaption.Name = "PackSoldCaption"
        Me.PackSoldCaption.Weight = 387.0R
        Me.PackSoldCaption.Text = "مباع"
        '
        'PackSoldCountCell
        '
        Me.PackSoldCountCell.Name = "PackSoldCountCell"
        Me.PackSoldCountCell.Weight = 230.0R
        Me.PackSoldCountCell.TextFormatString = "{0} لوح"
        Me.PackSoldCountCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PackSoldCount]")})
        '
        'PackSoldAreaCell
        '
        Me.PackSoldAreaCell.Name = "PackSoldAreaCell"
        Me.PackSoldAreaCell.Weight = 150.0R
        Me.PackSoldAreaCell.TextFormatString = "{0} م²"
        Me.PackSoldAreaCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PackSoldAreaText]")})
        '
        'PackTotalRow
        '
        Me.PackTotalRow.Name = "PackTotalRow"
        Me.PackTotalRow.Weight = 1.0R
        Me.PackTotalRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.PackTotalRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PackTotalRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.PackTotalCaption, Me.PackTotalCountCell, Me.PackTotalAreaCell})
        '
        'PackTotalCaption
        '
        Me.PackTotalCaption.Name = "PackTotalCaption"
        Me.PackTotalCaption.Weight = 387.0R
        Me.PackTotalCaption.Text = "إجمالي الحزمة"
        '
        'PackTotalCountCell
        '
        Me.PackTotalCountCell.Name = "PackTotalCountCell"
        Me.PackTotalCountCell.Weight = 230.0R
        Me.PackTotalCountCell.TextFormatString = "{0} لوح"
        Me.PackTotalCountCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PackTotalCount]")})
        '
        'PackTotalAreaCell
        '
        Me.PackTotalAreaCell.Name = "PackTotalAreaCell"
        Me.PackTotalAreaCell.Weight = 150.0R
        Me.PackTotalAreaCell.TextFormatString = "{0} م²"
        Me.PackTotalAreaCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[PackTotalAreaText]")})
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.Add(Me.PackFooterTable)
        '
        'TotalsTitleLabel
        '
        Me.TotalsTitleLabel.Name = "TotalsTitleLabel"
        Me.TotalsTitleLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 10.0!)
        Me.TotalsTitleLabel.SizeF = New System.Drawing.SizeF(767.0!, 26.0!)
        Me.TotalsTitleLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.TotalsTitleLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.TotalsTitleLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        Me.TotalsTitleLabel.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.TotalsTitleLabel.BorderWidth = 1.5!
        Me.TotalsTitleLabel.Text = "إجمالي الصنف"
        '
        'ItemTotalsTable
        '
        Me.ItemTotalsTable.Name = "ItemTotalsTable"
        Me.ItemTotalsTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 40.0!)
        Me.ItemTotalsTable.SizeF = New System.Drawing.SizeF(767.0!, 96.0!)
        Me.ItemTotalsTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.PackCountRow, Me.UnsoldTotalRow, Me.SoldTotalRow, Me.GrandTotalRow})
        Me.ItemTotalsTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.ItemTotalsTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.ItemTotalsTable.BorderWidth = 0.5!
        Me.ItemTotalsTable.BorderColor = System.Drawing.Color.Silver
        Me.ItemTotalsTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 2, 2, 100.0!)
        Me.ItemTotalsTable.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        '
        'PackCountRow
        '
        Me.PackCountRow.Name = "PackCountRow"
        Me.PackCountRow.Weight = 1.0R
        Me.PackCountRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.PackCountCaption, Me.PackCountValueCell, Me.PackCountBlankCell})
        '
        'PackCountCaption
        '
        Me.PackCountCaption.Name = "PackCountCaption"
        Me.PackCountCaption.Weight = 387.0R
        Me.PackCountCaption.Text = "عدد الحزم"
        '
        'PackCountValueCell
        '
        Me.PackCountValueCell.Name = "PackCountValueCell"
        Me.PackCountValueCell.Weight = 230.0R
        Me.PackCountValueCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?PackCountValue")})
        '
        'PackCountBlankCell
        '
        Me.PackCountBlankCell.Name = "PackCountBlankCell"
        Me.PackCountBlankCell.Weight = 150.0R
        '
        'UnsoldTotalRow
        '
        Me.UnsoldTotalRow.Name = "UnsoldTotalRow"
        Me.UnsoldTotalRow.Weight = 1.0R
        Me.UnsoldTotalRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.UnsoldTotalCaption, Me.UnsoldTotalCountCell, Me.UnsoldTotalAreaCell})
        '
        'UnsoldTotalCaption
        '
        Me.UnsoldTotalCaption.Name = "UnsoldTotalCaption"
        Me.UnsoldTotalCaption.Weight = 387.0R
        Me.UnsoldTotalCaption.Text = "غير مباع"
        '
        'UnsoldTotalCountCell
        '
        Me.UnsoldTotalCountCell.Name = "UnsoldTotalCountCell"
        Me.UnsoldTotalCountCell.Weight = 230.0R
        Me.UnsoldTotalCountCell.TextFormatString = "{0} لوح"
        Me.UnsoldTotalCountCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UnsoldCountValue")})
        '
        'UnsoldTotalAreaCell
        '
        Me.UnsoldTotalAreaCell.Name = "UnsoldTotalAreaCell"
        Me.UnsoldTotalAreaCell.Weight = 150.0R
        Me.UnsoldTotalAreaCell.TextFormatString = "{0} م²"
        Me.UnsoldTotalAreaCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UnsoldAreaText")})
        '
        'SoldTotalRow
        '
        Me.SoldTotalRow.Name = "SoldTotalRow"
        Me.SoldTotalRow.Weight = 1.0R
        Me.SoldTotalRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.SoldTotalCaption, Me.SoldTotalCountCell, Me.SoldTotalAreaCell})
        '
        'SoldTotalCaption
        '
        Me.SoldTotalCaption.Name = "SoldTotalCaption"
        Me.SoldTotalCaption.Weight = 387.0R
        Me.SoldTotalCaption.Text = "مباع"
        '
        'SoldTotalCountCell
        '
        Me.SoldTotalCountCell.Name = "SoldTotalCountCell"
        Me.SoldTotalCountCell.Weight = 230.0R
        Me.SoldTotalCountCell.TextFormatString = "{0} لوح"
        Me.SoldTotalCountCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SoldCountValue")})
        '
        'SoldTotalAreaCell
        '
        Me.SoldTotalAreaCell.Name = "SoldTotalAreaCell"
        Me.SoldTotalAreaCell.Weight = 150.0R
        Me.SoldTotalAreaCell.TextFormatString = "{0} م²"
        Me.SoldTotalAreaCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SoldAreaText")})
        '
        'GrandTotalRow
        '
        Me.GrandTotalRow.Name = "GrandTotalRow"
        Me.GrandTotalRow.Weight = 1.0R
        Me.GrandTotalRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.GrandTotalRow.BackColor = System.Drawing.Color.WhiteSmoke
        Me.GrandTotalRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.GrandTotalCaption, Me.GrandTotalCountCell, Me.GrandTotalAreaCell})
        '
        'GrandTotalCaption
        '
        Me.GrandTotalCaption.Name = "GrandTotalCaption"
        Me.GrandTotalCaption.Weight = 387.0R
        Me.GrandTotalCaption.Text = "الإجمالي"
        '
        'GrandTotalCountCell
        '
        Me.GrandTotalCountCell.Name = "GrandTotalCountCell"
        Me.GrandTotalCountCell.Weight = 230.0R
        Me.GrandTotalCountCell.TextFormatString = "{0} لوح"
        Me.GrandTotalCountCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TotalCountValue")})
        '
        'GrandTotalAreaCell
        '
        Me.GrandTotalAreaCell.Name = "GrandTotalAreaCell"
        Me.GrandTotalAreaCell.Weight = 150.0R
        Me.GrandTotalAreaCell.TextFormatString = "{0} م²"
        Me.GrandTotalAreaCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TotalAreaText")})
        '
        'CentimeterNoteLabel
        '
        Me.CentimeterNoteLabel.Name = "CentimeterNoteLabel"
        Me.CentimeterNoteLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 142.0!)
        Me.CentimeterNoteLabel.SizeF = New System.Drawing.SizeF(767.0!, 24.0!)
        Me.CentimeterNoteLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Italic)
        Me.CentimeterNoteLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CentimeterNoteLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        Me.CentimeterNoteLabel.TextFormatString = "صفوف أُدخلت بالسنتيمتر وحُوِّلت إلى المتر: {0}"
        Me.CentimeterNoteLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?CentimeterRowCount"), New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Visible", "?CentimeterRowCount > 0")})
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.TotalsTitleLabel, Me.ItemTotalsTable, Me.CentimeterNoteLabel})
        '
        'PageNumberInfo
        '
        Me.PageNumberInfo.Name = "PageNumberInfo"
        Me.PageNumberInfo.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 4.0!)
        Me.PageNumberInfo.SizeF = New System.Drawing.SizeF(100.0!, 20.0!)
        Me.PageNumberInfo.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.PageNumberInfo.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.PageNumberInfo.TextFormatString = "صفحة {0} من {1}"
        '
        'LblVelratoBrand
        '
        Me.LblVelratoBrand.Name = "LblVelratoBrand"
        Me.LblVelratoBrand.LocationFloat = New DevExpress.Utils.PointFloat(100.0!, 4.0!)
        Me.LblVelratoBrand.SizeF = New System.Drawing.SizeF(447.0!, 20.0!)
        Me.LblVelratoBrand.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.LblVelratoBrand.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.LblVelratoBrand.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.LblVelratoBrand.CanGrow = False
        Me.LblVelratoBrand.WordWrap = False
        '
        'UserLabel
        '
        Me.UserLabel.Name = "UserLabel"
        Me.UserLabel.LocationFloat = New DevExpress.Utils.PointFloat(547.0!, 4.0!)
        Me.UserLabel.SizeF = New System.Drawing.SizeF(220.0!, 20.0!)
        Me.UserLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.UserLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.UserLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.UserLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "'المستخدم: ' + ?ReportUser")})
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PageNumberInfo, Me.LblVelratoBrand, Me.UserLabel})
        '
        'RptSlabItemStatement
        '
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.ReportCompany, Me.ReportAddress, Me.ReportUser, Me.ItemNumberText, Me.ItemCodeText, Me.ItemNameText, Me.PrintDateText, Me.PackCountValue, Me.UnsoldCountValue, Me.UnsoldAreaText, Me.SoldCountValue, Me.SoldAreaText, Me.TotalCountValue, Me.TotalAreaText, Me.CentimeterRowCount})
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.GroupHeader1, Me.Detail, Me.GroupFooter1, Me.ReportFooter, Me.PageFooter})
        Me.Margins = New DevExpress.Drawing.DXMargins(30.0!, 30.0!, 30.0!, 30.0!)
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Landscape = False
        Me.PageWidth = 827
        Me.PageHeight = 1169
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.RequestParameters = False
        Me.Version = "24.2"
        CType(Me.ItemTotalsTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PackFooterTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnsTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PackTitleTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents ReportHeader As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents GroupHeader1 As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents GroupFooter1 As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents CompanyLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents AddressLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TitleLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ItemTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents ItemCaptionRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents ItemNumberCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ItemCodeCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ItemNameCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DateCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ItemValueRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents ItemNumberCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ItemCodeCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ItemNameCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DateCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackTitleTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents PackTitleRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents PackNameCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackCountCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ColumnsTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents ColumnsRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SequenceHeader As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents BarcodeHeader As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents LengthHeader As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WidthHeader As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents AreaHeader As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents StatusHeader As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DetailTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents DetailRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SequenceCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents BarcodeCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents LengthCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents WidthCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents AreaCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents StatusCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackFooterTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents PackUnsoldRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents PackUnsoldCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackUnsoldCountCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackUnsoldAreaCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackSoldRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents PackSoldCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackSoldCountCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackSoldAreaCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackTotalRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents PackTotalCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackTotalCountCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackTotalAreaCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalsTitleLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ItemTotalsTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents PackCountRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents PackCountCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackCountValueCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents PackCountBlankCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents UnsoldTotalRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents UnsoldTotalCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents UnsoldTotalCountCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents UnsoldTotalAreaCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SoldTotalRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SoldTotalCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SoldTotalCountCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SoldTotalAreaCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GrandTotalRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents GrandTotalCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GrandTotalCountCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents GrandTotalAreaCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CentimeterNoteLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageNumberInfo As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents LblVelratoBrand As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UserLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportCompany As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ReportAddress As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ReportUser As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ItemNumberText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ItemCodeText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents ItemNameText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PrintDateText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents PackCountValue As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UnsoldCountValue As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents UnsoldAreaText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SoldCountValue As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SoldAreaText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TotalCountValue As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TotalAreaText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents CentimeterRowCount As DevExpress.XtraReports.Parameters.Parameter
End Class
