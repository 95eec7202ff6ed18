<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptCrmRepVisits
    Inherits DevExpress.XtraReports.UI.XtraReport

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TopMarginBand = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMarginBand = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.HeaderBand = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.LinesHeaderBand = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.DetailBand = New DevExpress.XtraReports.UI.DetailBand()
        Me.FooterBand = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.CompanyTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.CompanySubTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.CompanyAddress = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.InfoTable = New DevExpress.XtraReports.UI.XRTable()
        Me.InfoRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.RepCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.RepValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DayCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DayValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitlesTable = New DevExpress.XtraReports.UI.XRTable()
        Me.TitlesRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.TitleNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleCheckIn = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleCheckOut = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleMinutes = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleParty = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleActivity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleDistance = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleMatch = New DevExpress.XtraReports.UI.XRTableCell()
        Me.LinesTable = New DevExpress.XtraReports.UI.XRTable()
        Me.LinesRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.ValueNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueCheckIn = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueCheckOut = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueMinutes = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueParty = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueActivity = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueDistance = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueMatch = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TotalsLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.CompanyName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.CompanySubName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.CompanyAddressParam = New DevExpress.XtraReports.Parameters.Parameter()
        Me.RepName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.DayText = New DevExpress.XtraReports.Parameters.Parameter()
        Me.TotalsText = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.InfoTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TitlesTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'CompanyName
        '
        Me.CompanyName.Name = "CompanyName"
        Me.CompanyName.Visible = False
        Me.CompanyName.Value = ""
        '
        'CompanySubName
        '
        Me.CompanySubName.Name = "CompanySubName"
        Me.CompanySubName.Visible = False
        Me.CompanySubName.Value = ""
        '
        'CompanyAddressParam
        '
        Me.CompanyAddressParam.Name = "CompanyAddressParam"
        Me.CompanyAddressParam.Visible = False
        Me.CompanyAddressParam.Value = ""
        '
        'RepName
        '
        Me.RepName.Name = "RepName"
        Me.RepName.Visible = False
        Me.RepName.Value = ""
        '
        'DayText
        '
        Me.DayText.Name = "DayText"
        Me.DayText.Visible = False
        Me.DayText.Value = ""
        '
        'TotalsText
        '
        Me.TotalsText.Name = "TotalsText"
        Me.TotalsText.Visible = False
        Me.TotalsText.Value = ""
        '
        'TopMarginBand
        '
        Me.TopMarginBand.Name = "TopMarginBand"
        Me.TopMarginBand.HeightF = 30.0!
        '
        'BottomMarginBand
        '
        Me.BottomMarginBand.Name = "BottomMarginBand"
        Me.BottomMarginBand.HeightF = 30.0!
        '
        'HeaderBand
        '
        Me.HeaderBand.Name = "HeaderBand"
        Me.HeaderBand.HeightF = 178.0!
        HeaderText(Me.CompanyTitle, "CompanyTitle", "?CompanyName", 0.0!, 26.0!, 15.0!, True)
        HeaderText(Me.CompanySubTitle, "CompanySubTitle", "?CompanySubName", 26.0!, 22.0!, 11.0!, False)
        HeaderText(Me.CompanyAddress, "CompanyAddress", "?CompanyAddressParam", 48.0!, 22.0!, 10.0!, False)
        '
        'ReportTitle
        '
        Me.ReportTitle.Name = "ReportTitle"
        Me.ReportTitle.Text = "تقرير زيارات المندوب"
        Me.ReportTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 78.0!)
        Me.ReportTitle.SizeF = New System.Drawing.SizeF(747.0!, 34.0!)
        Me.ReportTitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.ReportTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.ReportTitle.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.ReportTitle.StylePriority.UseFont = False
        Me.ReportTitle.StylePriority.UseTextAlignment = False
        Me.ReportTitle.StylePriority.UseBorders = False
        '
        'InfoTable
        '
        Me.InfoTable.Name = "InfoTable"
        Me.InfoTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 124.0!)
        Me.InfoTable.SizeF = New System.Drawing.SizeF(747.0!, 30.0!)
        Me.InfoTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.InfoTable.Rows.Add(Me.InfoRow)
        '
        'InfoRow
        '
        Me.InfoRow.Name = "InfoRow"
        Me.InfoRow.Weight = 1.0R
        CaptionCell(Me.RepCaption, "RepCaption", "المندوب", 0.5R)
        ValueCell(Me.RepValue, "RepValue", "?RepName", 2.5R)
        CaptionCell(Me.DayCaption, "DayCaption", "اليوم", 0.5R)
        ValueCell(Me.DayValue, "DayValue", "?DayText", 2.5R)
        Me.InfoRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.RepCaption, Me.RepValue, Me.DayCaption, Me.DayValue})
        '
        'HeaderBand controls
        '
        Me.HeaderBand.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.CompanyTitle, Me.CompanySubTitle, Me.CompanyAddress, Me.ReportTitle, Me.InfoTable})
        '
        'LinesHeaderBand
        '
        Me.LinesHeaderBand.Name = "LinesHeaderBand"
        Me.LinesHeaderBand.HeightF = 30.0!
        '
        'TitlesTable
        '
        Me.TitlesTable.Name = "TitlesTable"
        Me.TitlesTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.TitlesTable.SizeF = New System.Drawing.SizeF(747.0!, 30.0!)
        Me.TitlesTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.TitlesTable.Rows.Add(Me.TitlesRow)
        '
        'TitlesRow
        '
        Me.TitlesRow.Name = "TitlesRow"
        Me.TitlesRow.Weight = 1.0R
        CaptionCell(Me.TitleNo, "TitleNo", "م", 0.35R)
        CaptionCell(Me.TitleCheckIn, "TitleCheckIn", "الوصول", 0.7R)
        CaptionCell(Me.TitleCheckOut, "TitleCheckOut", "الانصراف", 0.7R)
        CaptionCell(Me.TitleMinutes, "TitleMinutes", "المدة (دقيقة)", 0.7R)
        CaptionCell(Me.TitleParty, "TitleParty", "العميل", 2.1R)
        CaptionCell(Me.TitleActivity, "TitleActivity", "المتابعة", 2.1R)
        CaptionCell(Me.TitleDistance, "TitleDistance", "المسافة", 0.7R)
        CaptionCell(Me.TitleMatch, "TitleMatch", "المطابقة", 1.1R)
        Me.TitlesRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.TitleNo, Me.TitleCheckIn, Me.TitleCheckOut, Me.TitleMinutes, Me.TitleParty, Me.TitleActivity, Me.TitleDistance, Me.TitleMatch})
        Me.LinesHeaderBand.Controls.Add(Me.TitlesTable)
        '
        'DetailBand
        '
        Me.DetailBand.Name = "DetailBand"
        Me.DetailBand.HeightF = 26.0!
        '
        'LinesTable
        '
        Me.LinesTable.Name = "LinesTable"
        Me.LinesTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.LinesTable.SizeF = New System.Drawing.SizeF(747.0!, 26.0!)
        Me.LinesTable.Borders = CType((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.LinesTable.Rows.Add(Me.LinesRow)
        '
        'LinesRow
        '
        Me.LinesRow.Name = "LinesRow"
        Me.LinesRow.Weight = 1.0R
        ValueCell(Me.ValueNo, "ValueNo", "[RowNo]", 0.35R)
        ValueCell(Me.ValueCheckIn, "ValueCheckIn", "[CheckInLocal]", 0.7R)
        ValueCell(Me.ValueCheckOut, "ValueCheckOut", "[CheckOutLocal]", 0.7R)
        ValueCell(Me.ValueMinutes, "ValueMinutes", "[Minutes]", 0.7R)
        ValueCell(Me.ValueParty, "ValueParty", "[PartyName]", 2.1R)
        ValueCell(Me.ValueActivity, "ValueActivity", "[ActivityName]", 2.1R)
        ValueCell(Me.ValueDistance, "ValueDistance", "[Distance]", 0.7R)
        ValueCell(Me.ValueMatch, "ValueMatch", "[MatchText]", 1.1R)
        Me.ValueParty.CanGrow = True
        Me.ValueParty.WordWrap = True
        Me.ValueActivity.CanGrow = True
        Me.ValueActivity.WordWrap = True
        Me.LinesRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.ValueNo, Me.ValueCheckIn, Me.ValueCheckOut, Me.ValueMinutes, Me.ValueParty, Me.ValueActivity, Me.ValueDistance, Me.ValueMatch})
        Me.DetailBand.Controls.Add(Me.LinesTable)
        '
        'FooterBand
        '
        Me.FooterBand.Name = "FooterBand"
        Me.FooterBand.HeightF = 44.0!
        '
        'TotalsLabel
        '
        Me.TotalsLabel.Name = "TotalsLabel"
        Me.TotalsLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 8.0!)
        Me.TotalsLabel.SizeF = New System.Drawing.SizeF(747.0!, 26.0!)
        Me.TotalsLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.TotalsLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.TotalsLabel.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?TotalsText"))
        Me.TotalsLabel.StylePriority.UseFont = False
        Me.TotalsLabel.StylePriority.UseTextAlignment = False
        Me.FooterBand.Controls.Add(Me.TotalsLabel)
        '
        'RptCrmRepVisits
        '
        Me.Name = "RptCrmRepVisits"
        Me.DisplayName = "تقرير زيارات المندوب"
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMarginBand, Me.HeaderBand, Me.LinesHeaderBand, Me.DetailBand, Me.FooterBand, Me.BottomMarginBand})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.CompanyName, Me.CompanySubName, Me.CompanyAddressParam, Me.RepName, Me.DayText, Me.TotalsText})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(40.0!, 40.0!, 30.0!, 30.0!)
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RequestParameters = False
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        CType(Me.LinesTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TitlesTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMarginBand As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMarginBand As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents HeaderBand As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents LinesHeaderBand As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents DetailBand As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents FooterBand As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents CompanyTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents CompanySubTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents CompanyAddress As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReportTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents InfoTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents InfoRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents RepCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents RepValue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DayCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DayValue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitlesTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents TitlesRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TitleNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleCheckIn As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleCheckOut As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleMinutes As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleParty As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleActivity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleDistance As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleMatch As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents LinesTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents LinesRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents ValueNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueCheckIn As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueCheckOut As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueMinutes As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueParty As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueActivity As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueDistance As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueMatch As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TotalsLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents CompanyName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents CompanySubName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents CompanyAddressParam As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents RepName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents DayText As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents TotalsText As DevExpress.XtraReports.Parameters.Parameter
End Class
