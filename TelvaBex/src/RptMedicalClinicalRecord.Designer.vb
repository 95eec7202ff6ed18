<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptMedicalClinicalRecord
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Designer
    'It can be modified using the Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.HeaderTable = New DevExpress.XtraReports.UI.XRTable()
        Me.FacilityRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.TitleRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.PatientRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.EncounterRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CellFacility = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellReportTitle = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellPatient = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellEncounter = New DevExpress.XtraReports.UI.XRTableCell()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.LblSectionTitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.LblSectionBody = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.FooterLine = New DevExpress.XtraReports.UI.XRLine()
        Me.LblFooter = New DevExpress.XtraReports.UI.XRLabel()
        Me.PageNumber = New DevExpress.XtraReports.UI.XRPageInfo()
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 45.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 45.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.HeaderTable})
        Me.PageHeader.HeightF = 134.0!
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.PrintOn = DevExpress.XtraReports.UI.PrintOnPages.NotWithReportHeader
        '
        'HeaderTable
        '
        Me.HeaderTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.HeaderTable.Name = "HeaderTable"
        Me.HeaderTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.FacilityRow, Me.TitleRow, Me.PatientRow, Me.EncounterRow})
        Me.HeaderTable.SizeF = New System.Drawing.SizeF(727.0!, 126.0!)
        Me.HeaderTable.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!)
        Me.HeaderTable.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 3, 3, 100.0!)
        Me.HeaderTable.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'FacilityRow
        '
        Me.FacilityRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellFacility})
        Me.FacilityRow.Name = "FacilityRow"
        Me.FacilityRow.Weight = 1.0R
        '
        'TitleRow
        '
        Me.TitleRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellReportTitle})
        Me.TitleRow.Name = "TitleRow"
        Me.TitleRow.Weight = 1.0R
        '
        'PatientRow
        '
        Me.PatientRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellPatient})
        Me.PatientRow.Name = "PatientRow"
        Me.PatientRow.Weight = 1.52R
        '
        'EncounterRow
        '
        Me.EncounterRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellEncounter})
        Me.EncounterRow.Name = "EncounterRow"
        Me.EncounterRow.Weight = 1.52R
        '
        'CellFacility
        '
        Me.CellFacility.CanGrow = True
        Me.CellFacility.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CellFacility.Multiline = True
        Me.CellFacility.Name = "CellFacility"
        Me.CellFacility.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.CellFacility.Weight = 1.0R
        Me.CellFacility.WordWrap = True
        '
        'CellReportTitle
        '
        Me.CellReportTitle.CanGrow = True
        Me.CellReportTitle.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CellReportTitle.Multiline = True
        Me.CellReportTitle.Name = "CellReportTitle"
        Me.CellReportTitle.Text = "Clinical Record"
        Me.CellReportTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopCenter
        Me.CellReportTitle.Weight = 1.0R
        Me.CellReportTitle.WordWrap = True
        '
        'CellPatient
        '
        Me.CellPatient.CanGrow = True
        Me.CellPatient.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CellPatient.Multiline = True
        Me.CellPatient.Name = "CellPatient"
        Me.CellPatient.Weight = 1.0R
        Me.CellPatient.WordWrap = True
        '
        'CellEncounter
        '
        Me.CellEncounter.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        Me.CellEncounter.BorderColor = System.Drawing.Color.Gray
        Me.CellEncounter.CanGrow = True
        Me.CellEncounter.Multiline = True
        Me.CellEncounter.Name = "CellEncounter"
        Me.CellEncounter.Weight = 1.0R
        Me.CellEncounter.WordWrap = True
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblSectionTitle, Me.LblSectionBody})
        Me.Detail.HeightF = 62.0!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'LblSectionTitle
        '
        Me.LblSectionTitle.BackColor = System.Drawing.Color.WhiteSmoke
        Me.LblSectionTitle.CanGrow = True
        Me.LblSectionTitle.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SectionTitle]")})
        Me.LblSectionTitle.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.LblSectionTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.LblSectionTitle.Multiline = True
        Me.LblSectionTitle.Name = "LblSectionTitle"
        Me.LblSectionTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 3, 3, 100.0!)
        Me.LblSectionTitle.SizeF = New System.Drawing.SizeF(727.0!, 24.0!)
        Me.LblSectionTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.LblSectionTitle.WordWrap = True
        '
        'LblSectionBody
        '
        Me.LblSectionBody.AllowMarkupText = False
        Me.LblSectionBody.CanGrow = True
        Me.LblSectionBody.CanShrink = False
        Me.LblSectionBody.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SectionBody]")})
        Me.LblSectionBody.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!)
        Me.LblSectionBody.KeepTogether = False
        Me.LblSectionBody.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 26.0!)
        Me.LblSectionBody.Multiline = True
        Me.LblSectionBody.Name = "LblSectionBody"
        Me.LblSectionBody.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 2, 6, 100.0!)
        Me.LblSectionBody.SizeF = New System.Drawing.SizeF(727.0!, 30.0!)
        Me.LblSectionBody.Text = "Not documented"
        Me.LblSectionBody.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        Me.LblSectionBody.WordWrap = True
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.FooterLine, Me.LblFooter, Me.PageNumber})
        Me.PageFooter.HeightF = 30.0!
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.PrintOn = DevExpress.XtraReports.UI.PrintOnPages.NotWithReportHeader
        '
        'FooterLine
        '
        Me.FooterLine.ForeColor = System.Drawing.Color.Gray
        Me.FooterLine.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.FooterLine.Name = "FooterLine"
        Me.FooterLine.SizeF = New System.Drawing.SizeF(727.0!, 2.0!)
        '
        'LblFooter
        '
        Me.LblFooter.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!)
        Me.LblFooter.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 6.0!)
        Me.LblFooter.Name = "LblFooter"
        Me.LblFooter.SizeF = New System.Drawing.SizeF(560.0!, 22.0!)
        Me.LblFooter.Text = "Clinical Record"
        Me.LblFooter.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'PageNumber
        '
        Me.PageNumber.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!)
        Me.PageNumber.LocationFloat = New DevExpress.Utils.PointFloat(567.0!, 6.0!)
        Me.PageNumber.Name = "PageNumber"
        Me.PageNumber.PageInfo = DevExpress.XtraPrinting.PageInfo.NumberOfTotal
        Me.PageNumber.SizeF = New System.Drawing.SizeF(160.0!, 22.0!)
        Me.PageNumber.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.PageNumber.TextFormatString = "Page {0} of {1}"
        '
        'RptMedicalClinicalRecord
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.PageHeader, Me.Detail, Me.PageFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!)
        Me.Landscape = False
        Me.Margins = New DevExpress.Drawing.DXMargins(50.0!, 50.0!, 45.0!, 45.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.ReportUnit = DevExpress.XtraReports.UI.ReportUnit.HundredthsOfAnInch
        Me.RequestParameters = False
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.No
        Me.Version = "24.2"
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents HeaderTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents FacilityRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TitleRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents PatientRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents EncounterRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents CellFacility As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellReportTitle As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellPatient As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents CellEncounter As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents LblSectionTitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents LblSectionBody As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents FooterLine As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents LblFooter As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PageNumber As DevExpress.XtraReports.UI.XRPageInfo
End Class
