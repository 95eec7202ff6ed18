Partial Class RptAdmissionFile
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough>
    Private Sub InitializeComponent()
        Me.SecDiagnosis = New DevExpress.XtraReports.UI.XRLabel()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.NotesHeader = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.NotesHead = New DevExpress.XtraReports.UI.XRTable()
        Me.SecAdmission = New DevExpress.XtraReports.UI.XRLabel()
        Me.DischargeTable = New DevExpress.XtraReports.UI.XRTable()
        Me.NotesRow = New DevExpress.XtraReports.UI.XRTable()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.NotesDetail = New DevExpress.XtraReports.UI.DetailBand()
        Me.AdmissionTable = New DevExpress.XtraReports.UI.XRTable()
        Me.DischargeDetail = New DevExpress.XtraReports.UI.DetailBand()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.SecDischarge = New DevExpress.XtraReports.UI.XRLabel()
        Me.HeaderTable = New DevExpress.XtraReports.UI.XRTable()
        Me.PageNumber = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.LblDiagnosis = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.NotesReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.LblPrintedBy = New DevExpress.XtraReports.UI.XRLabel()
        Me.DischargeReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.SecNotes = New DevExpress.XtraReports.UI.XRLabel()
        Me.HeaderTable_Row0 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.HeaderTable_Row1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.HeaderTable_Row2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.HeaderTable_Row3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.CellFacility = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellFacilitySub = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellTitle = New DevExpress.XtraReports.UI.XRTableCell()
        Me.CellPatientLine = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_Row0 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.AdmissionTable_Row1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.AdmissionTable_Row2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.AdmissionTable_Row3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.AdmissionTable_Row4 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.AdmissionTable_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R0C2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R0C3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R1C0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R1C1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R1C2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R1C3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R2C0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R2C1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R2C2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R2C3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R3C0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R3C1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R3C2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R3C3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R4C0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R4C1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R4C2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.AdmissionTable_R4C3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DischargeTable_Row0 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.DischargeTable_Row1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.DischargeTable_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DischargeTable_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DischargeTable_R0C2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DischargeTable_R0C3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DischargeTable_R1C0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DischargeTable_R1C1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DischargeTable_R1C2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DischargeTable_R1C3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesHead_Row0 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.NotesHead_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesHead_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesHead_R0C2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesHead_R0C3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesHead_R0C4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesHead_R0C5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesHead_R0C6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesHead_R0C7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NotesRow_Row0 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.NoteCellAt = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NoteCellNurse = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NoteCellBP = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NoteCellPulse = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NoteCellTemp = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NoteCellResp = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NoteCellO2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.NoteCellText = New DevExpress.XtraReports.UI.XRTableCell()
        CType(Me.NotesHead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DischargeTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NotesRow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AdmissionTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'SecDiagnosis
        '
        Me.SecDiagnosis.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.SecDiagnosis.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SecDiagnosis.ForeColor = System.Drawing.Color.White
        Me.SecDiagnosis.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 166.0!)
        Me.SecDiagnosis.Name = "SecDiagnosis"
        Me.SecDiagnosis.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.SecDiagnosis.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.SecDiagnosis.SizeF = New System.Drawing.SizeF(767.0!, 22.0!)
        Me.SecDiagnosis.StylePriority.UseBackColor = False
        Me.SecDiagnosis.StylePriority.UseFont = False
        Me.SecDiagnosis.StylePriority.UseForeColor = False
        Me.SecDiagnosis.StylePriority.UsePadding = False
        Me.SecDiagnosis.StylePriority.UseTextAlignment = False
        Me.SecDiagnosis.Text = "التشخيص عند الدخول"
        Me.SecDiagnosis.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.SecAdmission, Me.AdmissionTable, Me.SecDiagnosis, Me.LblDiagnosis})
        Me.Detail.HeightF = 232.0!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'NotesHeader
        '
        Me.NotesHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.SecNotes, Me.NotesHead})
        Me.NotesHeader.HeightF = 56.0!
        Me.NotesHeader.Name = "NotesHeader"
        Me.NotesHeader.RepeatEveryPage = True
        '
        'NotesHead
        '
        Me.NotesHead.KeepTogether = True
        Me.NotesHead.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 28.0!)
        Me.NotesHead.Name = "NotesHead"
        Me.NotesHead.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.NotesHead_Row0})
        Me.NotesHead.SizeF = New System.Drawing.SizeF(767.0!, 26.0!)
        '
        'SecAdmission
        '
        Me.SecAdmission.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.SecAdmission.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SecAdmission.ForeColor = System.Drawing.Color.White
        Me.SecAdmission.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 4.0!)
        Me.SecAdmission.Name = "SecAdmission"
        Me.SecAdmission.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.SecAdmission.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.SecAdmission.SizeF = New System.Drawing.SizeF(767.0!, 22.0!)
        Me.SecAdmission.StylePriority.UseBackColor = False
        Me.SecAdmission.StylePriority.UseFont = False
        Me.SecAdmission.StylePriority.UseForeColor = False
        Me.SecAdmission.StylePriority.UsePadding = False
        Me.SecAdmission.StylePriority.UseTextAlignment = False
        Me.SecAdmission.Text = "بيانات الدخول"
        Me.SecAdmission.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'DischargeTable
        '
        Me.DischargeTable.KeepTogether = True
        Me.DischargeTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 28.0!)
        Me.DischargeTable.Name = "DischargeTable"
        Me.DischargeTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.DischargeTable_Row0, Me.DischargeTable_Row1})
        Me.DischargeTable.SizeF = New System.Drawing.SizeF(767.0!, 52.0!)
        '
        'NotesRow
        '
        Me.NotesRow.KeepTogether = True
        Me.NotesRow.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.NotesRow.Name = "NotesRow"
        Me.NotesRow.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.NotesRow_Row0})
        Me.NotesRow.SizeF = New System.Drawing.SizeF(767.0!, 26.0!)
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 40.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.LblPrintedBy, Me.PageNumber})
        Me.PageFooter.HeightF = 22.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'NotesDetail
        '
        Me.NotesDetail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.NotesRow})
        Me.NotesDetail.HeightF = 26.0!
        Me.NotesDetail.Name = "NotesDetail"
        '
        'AdmissionTable
        '
        Me.AdmissionTable.KeepTogether = True
        Me.AdmissionTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 28.0!)
        Me.AdmissionTable.Name = "AdmissionTable"
        Me.AdmissionTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.AdmissionTable_Row0, Me.AdmissionTable_Row1, Me.AdmissionTable_Row2, Me.AdmissionTable_Row3, Me.AdmissionTable_Row4})
        Me.AdmissionTable.SizeF = New System.Drawing.SizeF(767.0!, 130.0!)
        '
        'DischargeDetail
        '
        Me.DischargeDetail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.SecDischarge, Me.DischargeTable})
        Me.DischargeDetail.HeightF = 88.0!
        Me.DischargeDetail.KeepTogether = True
        Me.DischargeDetail.Name = "DischargeDetail"
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 30.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'SecDischarge
        '
        Me.SecDischarge.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.SecDischarge.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SecDischarge.ForeColor = System.Drawing.Color.White
        Me.SecDischarge.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 4.0!)
        Me.SecDischarge.Name = "SecDischarge"
        Me.SecDischarge.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.SecDischarge.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.SecDischarge.SizeF = New System.Drawing.SizeF(767.0!, 22.0!)
        Me.SecDischarge.StylePriority.UseBackColor = False
        Me.SecDischarge.StylePriority.UseFont = False
        Me.SecDischarge.StylePriority.UseForeColor = False
        Me.SecDischarge.StylePriority.UsePadding = False
        Me.SecDischarge.StylePriority.UseTextAlignment = False
        Me.SecDischarge.Text = "بيانات الخروج"
        Me.SecDischarge.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'HeaderTable
        '
        Me.HeaderTable.KeepTogether = True
        Me.HeaderTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.HeaderTable.Name = "HeaderTable"
        Me.HeaderTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.HeaderTable_Row0, Me.HeaderTable_Row1, Me.HeaderTable_Row2, Me.HeaderTable_Row3})
        Me.HeaderTable.SizeF = New System.Drawing.SizeF(767.0!, 120.0!)
        '
        'PageNumber
        '
        Me.PageNumber.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!)
        Me.PageNumber.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.PageNumber.Name = "PageNumber"
        Me.PageNumber.SizeF = New System.Drawing.SizeF(190.0!, 18.0!)
        Me.PageNumber.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.PageNumber.TextFormatString = "صفحة {0} من {1}"
        '
        'LblDiagnosis
        '
        Me.LblDiagnosis.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.LblDiagnosis.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.LblDiagnosis.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.5!)
        Me.LblDiagnosis.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 190.0!)
        Me.LblDiagnosis.Multiline = True
        Me.LblDiagnosis.Name = "LblDiagnosis"
        Me.LblDiagnosis.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 3, 3, 100.0!)
        Me.LblDiagnosis.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblDiagnosis.SizeF = New System.Drawing.SizeF(767.0!, 36.0!)
        Me.LblDiagnosis.StylePriority.UseBorderColor = False
        Me.LblDiagnosis.StylePriority.UseBorders = False
        Me.LblDiagnosis.StylePriority.UseFont = False
        Me.LblDiagnosis.StylePriority.UsePadding = False
        Me.LblDiagnosis.StylePriority.UseTextAlignment = False
        Me.LblDiagnosis.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopJustify
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.HeaderTable})
        Me.ReportHeader.HeightF = 128.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'NotesReport
        '
        Me.NotesReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.NotesHeader, Me.NotesDetail})
        Me.NotesReport.Level = 1
        Me.NotesReport.Name = "NotesReport"
        '
        'LblPrintedBy
        '
        Me.LblPrintedBy.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.LblPrintedBy.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.LblPrintedBy.CanGrow = False
        Me.LblPrintedBy.Font = New DevExpress.Drawing.DXFont("Tahoma", 8.0!)
        Me.LblPrintedBy.LocationFloat = New DevExpress.Utils.PointFloat(200.0!, 2.0!)
        Me.LblPrintedBy.Multiline = True
        Me.LblPrintedBy.Name = "LblPrintedBy"
        Me.LblPrintedBy.Padding = New DevExpress.XtraPrinting.PaddingInfo(5, 5, 3, 3, 100.0!)
        Me.LblPrintedBy.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.LblPrintedBy.SizeF = New System.Drawing.SizeF(567.0!, 18.0!)
        Me.LblPrintedBy.StylePriority.UseBorderColor = False
        Me.LblPrintedBy.StylePriority.UseBorders = False
        Me.LblPrintedBy.StylePriority.UseFont = False
        Me.LblPrintedBy.StylePriority.UsePadding = False
        Me.LblPrintedBy.StylePriority.UseTextAlignment = False
        Me.LblPrintedBy.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'DischargeReport
        '
        Me.DischargeReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.DischargeDetail})
        Me.DischargeReport.Level = 0
        Me.DischargeReport.Name = "DischargeReport"
        '
        'SecNotes
        '
        Me.SecNotes.BackColor = System.Drawing.Color.FromArgb(CType(CType(30, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.SecNotes.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.SecNotes.ForeColor = System.Drawing.Color.White
        Me.SecNotes.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 4.0!)
        Me.SecNotes.Name = "SecNotes"
        Me.SecNotes.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 0, 0, 100.0!)
        Me.SecNotes.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.SecNotes.SizeF = New System.Drawing.SizeF(767.0!, 22.0!)
        Me.SecNotes.StylePriority.UseBackColor = False
        Me.SecNotes.StylePriority.UseFont = False
        Me.SecNotes.StylePriority.UseForeColor = False
        Me.SecNotes.StylePriority.UsePadding = False
        Me.SecNotes.StylePriority.UseTextAlignment = False
        Me.SecNotes.Text = "ملاحظات التمريض"
        Me.SecNotes.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'HeaderTable_Row0
        '
        Me.HeaderTable_Row0.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellFacility})
        Me.HeaderTable_Row0.Name = "HeaderTable_Row0"
        Me.HeaderTable_Row0.Weight = 1.0R
        '
        'HeaderTable_Row1
        '
        Me.HeaderTable_Row1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellFacilitySub})
        Me.HeaderTable_Row1.Name = "HeaderTable_Row1"
        Me.HeaderTable_Row1.Weight = 1.0R
        '
        'HeaderTable_Row2
        '
        Me.HeaderTable_Row2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellTitle})
        Me.HeaderTable_Row2.Name = "HeaderTable_Row2"
        Me.HeaderTable_Row2.Weight = 1.0R
        '
        'HeaderTable_Row3
        '
        Me.HeaderTable_Row3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.CellPatientLine})
        Me.HeaderTable_Row3.Name = "HeaderTable_Row3"
        Me.HeaderTable_Row3.Weight = 1.0R
        '
        'CellFacility
        '
        Me.CellFacility.BackColor = System.Drawing.Color.White
        Me.CellFacility.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.CellFacility.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.CellFacility.Font = New DevExpress.Drawing.DXFont("Tahoma", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CellFacility.Multiline = True
        Me.CellFacility.Name = "CellFacility"
        Me.CellFacility.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.CellFacility.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.CellFacility.StylePriority.UseBackColor = False
        Me.CellFacility.StylePriority.UseBorderColor = False
        Me.CellFacility.StylePriority.UseBorders = False
        Me.CellFacility.StylePriority.UseFont = False
        Me.CellFacility.StylePriority.UsePadding = False
        Me.CellFacility.StylePriority.UseTextAlignment = False
        Me.CellFacility.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellFacility.Weight = 1.0R
        '
        'CellFacilitySub
        '
        Me.CellFacilitySub.BackColor = System.Drawing.Color.White
        Me.CellFacilitySub.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.CellFacilitySub.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.CellFacilitySub.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.CellFacilitySub.Multiline = True
        Me.CellFacilitySub.Name = "CellFacilitySub"
        Me.CellFacilitySub.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.CellFacilitySub.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.CellFacilitySub.StylePriority.UseBackColor = False
        Me.CellFacilitySub.StylePriority.UseBorderColor = False
        Me.CellFacilitySub.StylePriority.UseBorders = False
        Me.CellFacilitySub.StylePriority.UseFont = False
        Me.CellFacilitySub.StylePriority.UsePadding = False
        Me.CellFacilitySub.StylePriority.UseTextAlignment = False
        Me.CellFacilitySub.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellFacilitySub.Weight = 1.0R
        '
        'CellTitle
        '
        Me.CellTitle.BackColor = System.Drawing.Color.White
        Me.CellTitle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.CellTitle.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.CellTitle.Font = New DevExpress.Drawing.DXFont("Tahoma", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CellTitle.Multiline = True
        Me.CellTitle.Name = "CellTitle"
        Me.CellTitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.CellTitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.CellTitle.StylePriority.UseBackColor = False
        Me.CellTitle.StylePriority.UseBorderColor = False
        Me.CellTitle.StylePriority.UseBorders = False
        Me.CellTitle.StylePriority.UseFont = False
        Me.CellTitle.StylePriority.UsePadding = False
        Me.CellTitle.StylePriority.UseTextAlignment = False
        Me.CellTitle.Text = "ملف الإيواء"
        Me.CellTitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellTitle.Weight = 1.0R
        '
        'CellPatientLine
        '
        Me.CellPatientLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.CellPatientLine.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.CellPatientLine.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.CellPatientLine.Font = New DevExpress.Drawing.DXFont("Tahoma", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CellPatientLine.Multiline = True
        Me.CellPatientLine.Name = "CellPatientLine"
        Me.CellPatientLine.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.CellPatientLine.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.CellPatientLine.StylePriority.UseBackColor = False
        Me.CellPatientLine.StylePriority.UseBorderColor = False
        Me.CellPatientLine.StylePriority.UseBorders = False
        Me.CellPatientLine.StylePriority.UseFont = False
        Me.CellPatientLine.StylePriority.UsePadding = False
        Me.CellPatientLine.StylePriority.UseTextAlignment = False
        Me.CellPatientLine.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.CellPatientLine.Weight = 1.0R
        '
        'AdmissionTable_Row0
        '
        Me.AdmissionTable_Row0.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.AdmissionTable_R0C0, Me.AdmissionTable_R0C1, Me.AdmissionTable_R0C2, Me.AdmissionTable_R0C3})
        Me.AdmissionTable_Row0.Name = "AdmissionTable_Row0"
        Me.AdmissionTable_Row0.Weight = 1.0R
        '
        'AdmissionTable_Row1
        '
        Me.AdmissionTable_Row1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.AdmissionTable_R1C0, Me.AdmissionTable_R1C1, Me.AdmissionTable_R1C2, Me.AdmissionTable_R1C3})
        Me.AdmissionTable_Row1.Name = "AdmissionTable_Row1"
        Me.AdmissionTable_Row1.Weight = 1.0R
        '
        'AdmissionTable_Row2
        '
        Me.AdmissionTable_Row2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.AdmissionTable_R2C0, Me.AdmissionTable_R2C1, Me.AdmissionTable_R2C2, Me.AdmissionTable_R2C3})
        Me.AdmissionTable_Row2.Name = "AdmissionTable_Row2"
        Me.AdmissionTable_Row2.Weight = 1.0R
        '
        'AdmissionTable_Row3
        '
        Me.AdmissionTable_Row3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.AdmissionTable_R3C0, Me.AdmissionTable_R3C1, Me.AdmissionTable_R3C2, Me.AdmissionTable_R3C3})
        Me.AdmissionTable_Row3.Name = "AdmissionTable_Row3"
        Me.AdmissionTable_Row3.Weight = 1.0R
        '
        'AdmissionTable_Row4
        '
        Me.AdmissionTable_Row4.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.AdmissionTable_R4C0, Me.AdmissionTable_R4C1, Me.AdmissionTable_R4C2, Me.AdmissionTable_R4C3})
        Me.AdmissionTable_Row4.Name = "AdmissionTable_Row4"
        Me.AdmissionTable_Row4.Weight = 1.0R
        '
        'AdmissionTable_R0C0
        '
        Me.AdmissionTable_R0C0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R0C0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R0C0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R0C0.Multiline = True
        Me.AdmissionTable_R0C0.Name = "AdmissionTable_R0C0"
        Me.AdmissionTable_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R0C0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R0C0.StylePriority.UseBackColor = False
        Me.AdmissionTable_R0C0.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R0C0.StylePriority.UseBorders = False
        Me.AdmissionTable_R0C0.StylePriority.UseFont = False
        Me.AdmissionTable_R0C0.StylePriority.UsePadding = False
        Me.AdmissionTable_R0C0.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R0C0.Text = "رقم الدخول"
        Me.AdmissionTable_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R0C0.Weight = 0.9R
        '
        'AdmissionTable_R0C1
        '
        Me.AdmissionTable_R0C1.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R0C1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R0C1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R0C1.Multiline = True
        Me.AdmissionTable_R0C1.Name = "AdmissionTable_R0C1"
        Me.AdmissionTable_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R0C1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R0C1.StylePriority.UseBackColor = False
        Me.AdmissionTable_R0C1.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R0C1.StylePriority.UseBorders = False
        Me.AdmissionTable_R0C1.StylePriority.UseFont = False
        Me.AdmissionTable_R0C1.StylePriority.UsePadding = False
        Me.AdmissionTable_R0C1.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R0C1.Weight = 1.6R
        '
        'AdmissionTable_R0C2
        '
        Me.AdmissionTable_R0C2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R0C2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R0C2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R0C2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R0C2.Multiline = True
        Me.AdmissionTable_R0C2.Name = "AdmissionTable_R0C2"
        Me.AdmissionTable_R0C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R0C2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R0C2.StylePriority.UseBackColor = False
        Me.AdmissionTable_R0C2.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R0C2.StylePriority.UseBorders = False
        Me.AdmissionTable_R0C2.StylePriority.UseFont = False
        Me.AdmissionTable_R0C2.StylePriority.UsePadding = False
        Me.AdmissionTable_R0C2.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R0C2.Text = "المريض"
        Me.AdmissionTable_R0C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R0C2.Weight = 0.9R
        '
        'AdmissionTable_R0C3
        '
        Me.AdmissionTable_R0C3.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R0C3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R0C3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R0C3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R0C3.Multiline = True
        Me.AdmissionTable_R0C3.Name = "AdmissionTable_R0C3"
        Me.AdmissionTable_R0C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R0C3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R0C3.StylePriority.UseBackColor = False
        Me.AdmissionTable_R0C3.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R0C3.StylePriority.UseBorders = False
        Me.AdmissionTable_R0C3.StylePriority.UseFont = False
        Me.AdmissionTable_R0C3.StylePriority.UsePadding = False
        Me.AdmissionTable_R0C3.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R0C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R0C3.Weight = 1.6R
        '
        'AdmissionTable_R1C0
        '
        Me.AdmissionTable_R1C0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R1C0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R1C0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R1C0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R1C0.Multiline = True
        Me.AdmissionTable_R1C0.Name = "AdmissionTable_R1C0"
        Me.AdmissionTable_R1C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R1C0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R1C0.StylePriority.UseBackColor = False
        Me.AdmissionTable_R1C0.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R1C0.StylePriority.UseBorders = False
        Me.AdmissionTable_R1C0.StylePriority.UseFont = False
        Me.AdmissionTable_R1C0.StylePriority.UsePadding = False
        Me.AdmissionTable_R1C0.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R1C0.Text = "رقم الملف"
        Me.AdmissionTable_R1C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R1C0.Weight = 0.9R
        '
        'AdmissionTable_R1C1
        '
        Me.AdmissionTable_R1C1.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R1C1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R1C1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R1C1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R1C1.Multiline = True
        Me.AdmissionTable_R1C1.Name = "AdmissionTable_R1C1"
        Me.AdmissionTable_R1C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R1C1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R1C1.StylePriority.UseBackColor = False
        Me.AdmissionTable_R1C1.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R1C1.StylePriority.UseBorders = False
        Me.AdmissionTable_R1C1.StylePriority.UseFont = False
        Me.AdmissionTable_R1C1.StylePriority.UsePadding = False
        Me.AdmissionTable_R1C1.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R1C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R1C1.Weight = 1.6R
        '
        'AdmissionTable_R1C2
        '
        Me.AdmissionTable_R1C2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R1C2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R1C2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R1C2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R1C2.Multiline = True
        Me.AdmissionTable_R1C2.Name = "AdmissionTable_R1C2"
        Me.AdmissionTable_R1C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R1C2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R1C2.StylePriority.UseBackColor = False
        Me.AdmissionTable_R1C2.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R1C2.StylePriority.UseBorders = False
        Me.AdmissionTable_R1C2.StylePriority.UseFont = False
        Me.AdmissionTable_R1C2.StylePriority.UsePadding = False
        Me.AdmissionTable_R1C2.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R1C2.Text = "القسم"
        Me.AdmissionTable_R1C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R1C2.Weight = 0.9R
        '
        'AdmissionTable_R1C3
        '
        Me.AdmissionTable_R1C3.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R1C3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R1C3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R1C3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R1C3.Multiline = True
        Me.AdmissionTable_R1C3.Name = "AdmissionTable_R1C3"
        Me.AdmissionTable_R1C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R1C3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R1C3.StylePriority.UseBackColor = False
        Me.AdmissionTable_R1C3.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R1C3.StylePriority.UseBorders = False
        Me.AdmissionTable_R1C3.StylePriority.UseFont = False
        Me.AdmissionTable_R1C3.StylePriority.UsePadding = False
        Me.AdmissionTable_R1C3.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R1C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R1C3.Weight = 1.6R
        '
        'AdmissionTable_R2C0
        '
        Me.AdmissionTable_R2C0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R2C0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R2C0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R2C0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R2C0.Multiline = True
        Me.AdmissionTable_R2C0.Name = "AdmissionTable_R2C0"
        Me.AdmissionTable_R2C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R2C0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R2C0.StylePriority.UseBackColor = False
        Me.AdmissionTable_R2C0.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R2C0.StylePriority.UseBorders = False
        Me.AdmissionTable_R2C0.StylePriority.UseFont = False
        Me.AdmissionTable_R2C0.StylePriority.UsePadding = False
        Me.AdmissionTable_R2C0.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R2C0.Text = "الطبيب"
        Me.AdmissionTable_R2C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R2C0.Weight = 0.9R
        '
        'AdmissionTable_R2C1
        '
        Me.AdmissionTable_R2C1.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R2C1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R2C1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R2C1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R2C1.Multiline = True
        Me.AdmissionTable_R2C1.Name = "AdmissionTable_R2C1"
        Me.AdmissionTable_R2C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R2C1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R2C1.StylePriority.UseBackColor = False
        Me.AdmissionTable_R2C1.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R2C1.StylePriority.UseBorders = False
        Me.AdmissionTable_R2C1.StylePriority.UseFont = False
        Me.AdmissionTable_R2C1.StylePriority.UsePadding = False
        Me.AdmissionTable_R2C1.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R2C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R2C1.Weight = 1.6R
        '
        'AdmissionTable_R2C2
        '
        Me.AdmissionTable_R2C2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R2C2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R2C2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R2C2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R2C2.Multiline = True
        Me.AdmissionTable_R2C2.Name = "AdmissionTable_R2C2"
        Me.AdmissionTable_R2C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R2C2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R2C2.StylePriority.UseBackColor = False
        Me.AdmissionTable_R2C2.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R2C2.StylePriority.UseBorders = False
        Me.AdmissionTable_R2C2.StylePriority.UseFont = False
        Me.AdmissionTable_R2C2.StylePriority.UsePadding = False
        Me.AdmissionTable_R2C2.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R2C2.Text = "الغرفة"
        Me.AdmissionTable_R2C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R2C2.Weight = 0.9R
        '
        'AdmissionTable_R2C3
        '
        Me.AdmissionTable_R2C3.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R2C3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R2C3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R2C3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R2C3.Multiline = True
        Me.AdmissionTable_R2C3.Name = "AdmissionTable_R2C3"
        Me.AdmissionTable_R2C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R2C3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R2C3.StylePriority.UseBackColor = False
        Me.AdmissionTable_R2C3.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R2C3.StylePriority.UseBorders = False
        Me.AdmissionTable_R2C3.StylePriority.UseFont = False
        Me.AdmissionTable_R2C3.StylePriority.UsePadding = False
        Me.AdmissionTable_R2C3.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R2C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R2C3.Weight = 1.6R
        '
        'AdmissionTable_R3C0
        '
        Me.AdmissionTable_R3C0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R3C0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R3C0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R3C0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R3C0.Multiline = True
        Me.AdmissionTable_R3C0.Name = "AdmissionTable_R3C0"
        Me.AdmissionTable_R3C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R3C0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R3C0.StylePriority.UseBackColor = False
        Me.AdmissionTable_R3C0.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R3C0.StylePriority.UseBorders = False
        Me.AdmissionTable_R3C0.StylePriority.UseFont = False
        Me.AdmissionTable_R3C0.StylePriority.UsePadding = False
        Me.AdmissionTable_R3C0.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R3C0.Text = "السرير"
        Me.AdmissionTable_R3C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R3C0.Weight = 0.9R
        '
        'AdmissionTable_R3C1
        '
        Me.AdmissionTable_R3C1.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R3C1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R3C1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R3C1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R3C1.Multiline = True
        Me.AdmissionTable_R3C1.Name = "AdmissionTable_R3C1"
        Me.AdmissionTable_R3C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R3C1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R3C1.StylePriority.UseBackColor = False
        Me.AdmissionTable_R3C1.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R3C1.StylePriority.UseBorders = False
        Me.AdmissionTable_R3C1.StylePriority.UseFont = False
        Me.AdmissionTable_R3C1.StylePriority.UsePadding = False
        Me.AdmissionTable_R3C1.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R3C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R3C1.Weight = 1.6R
        '
        'AdmissionTable_R3C2
        '
        Me.AdmissionTable_R3C2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R3C2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R3C2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R3C2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R3C2.Multiline = True
        Me.AdmissionTable_R3C2.Name = "AdmissionTable_R3C2"
        Me.AdmissionTable_R3C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R3C2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R3C2.StylePriority.UseBackColor = False
        Me.AdmissionTable_R3C2.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R3C2.StylePriority.UseBorders = False
        Me.AdmissionTable_R3C2.StylePriority.UseFont = False
        Me.AdmissionTable_R3C2.StylePriority.UsePadding = False
        Me.AdmissionTable_R3C2.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R3C2.Text = "نوع القسم"
        Me.AdmissionTable_R3C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R3C2.Weight = 0.9R
        '
        'AdmissionTable_R3C3
        '
        Me.AdmissionTable_R3C3.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R3C3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R3C3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R3C3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R3C3.Multiline = True
        Me.AdmissionTable_R3C3.Name = "AdmissionTable_R3C3"
        Me.AdmissionTable_R3C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R3C3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R3C3.StylePriority.UseBackColor = False
        Me.AdmissionTable_R3C3.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R3C3.StylePriority.UseBorders = False
        Me.AdmissionTable_R3C3.StylePriority.UseFont = False
        Me.AdmissionTable_R3C3.StylePriority.UsePadding = False
        Me.AdmissionTable_R3C3.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R3C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R3C3.Weight = 1.6R
        '
        'AdmissionTable_R4C0
        '
        Me.AdmissionTable_R4C0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R4C0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R4C0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R4C0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R4C0.Multiline = True
        Me.AdmissionTable_R4C0.Name = "AdmissionTable_R4C0"
        Me.AdmissionTable_R4C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R4C0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R4C0.StylePriority.UseBackColor = False
        Me.AdmissionTable_R4C0.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R4C0.StylePriority.UseBorders = False
        Me.AdmissionTable_R4C0.StylePriority.UseFont = False
        Me.AdmissionTable_R4C0.StylePriority.UsePadding = False
        Me.AdmissionTable_R4C0.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R4C0.Text = "تاريخ الدخول"
        Me.AdmissionTable_R4C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R4C0.Weight = 0.9R
        '
        'AdmissionTable_R4C1
        '
        Me.AdmissionTable_R4C1.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R4C1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R4C1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R4C1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R4C1.Multiline = True
        Me.AdmissionTable_R4C1.Name = "AdmissionTable_R4C1"
        Me.AdmissionTable_R4C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R4C1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R4C1.StylePriority.UseBackColor = False
        Me.AdmissionTable_R4C1.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R4C1.StylePriority.UseBorders = False
        Me.AdmissionTable_R4C1.StylePriority.UseFont = False
        Me.AdmissionTable_R4C1.StylePriority.UsePadding = False
        Me.AdmissionTable_R4C1.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R4C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R4C1.Weight = 1.6R
        '
        'AdmissionTable_R4C2
        '
        Me.AdmissionTable_R4C2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.AdmissionTable_R4C2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R4C2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R4C2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.AdmissionTable_R4C2.Multiline = True
        Me.AdmissionTable_R4C2.Name = "AdmissionTable_R4C2"
        Me.AdmissionTable_R4C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R4C2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R4C2.StylePriority.UseBackColor = False
        Me.AdmissionTable_R4C2.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R4C2.StylePriority.UseBorders = False
        Me.AdmissionTable_R4C2.StylePriority.UseFont = False
        Me.AdmissionTable_R4C2.StylePriority.UsePadding = False
        Me.AdmissionTable_R4C2.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R4C2.Text = "حالة الملف"
        Me.AdmissionTable_R4C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R4C2.Weight = 0.9R
        '
        'AdmissionTable_R4C3
        '
        Me.AdmissionTable_R4C3.BackColor = System.Drawing.Color.White
        Me.AdmissionTable_R4C3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.AdmissionTable_R4C3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.AdmissionTable_R4C3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.AdmissionTable_R4C3.Multiline = True
        Me.AdmissionTable_R4C3.Name = "AdmissionTable_R4C3"
        Me.AdmissionTable_R4C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.AdmissionTable_R4C3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AdmissionTable_R4C3.StylePriority.UseBackColor = False
        Me.AdmissionTable_R4C3.StylePriority.UseBorderColor = False
        Me.AdmissionTable_R4C3.StylePriority.UseBorders = False
        Me.AdmissionTable_R4C3.StylePriority.UseFont = False
        Me.AdmissionTable_R4C3.StylePriority.UsePadding = False
        Me.AdmissionTable_R4C3.StylePriority.UseTextAlignment = False
        Me.AdmissionTable_R4C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.AdmissionTable_R4C3.Weight = 1.6R
        '
        'DischargeTable_Row0
        '
        Me.DischargeTable_Row0.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.DischargeTable_R0C0, Me.DischargeTable_R0C1, Me.DischargeTable_R0C2, Me.DischargeTable_R0C3})
        Me.DischargeTable_Row0.Name = "DischargeTable_Row0"
        Me.DischargeTable_Row0.Weight = 1.0R
        '
        'DischargeTable_Row1
        '
        Me.DischargeTable_Row1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.DischargeTable_R1C0, Me.DischargeTable_R1C1, Me.DischargeTable_R1C2, Me.DischargeTable_R1C3})
        Me.DischargeTable_Row1.Name = "DischargeTable_Row1"
        Me.DischargeTable_Row1.Weight = 1.0R
        '
        'DischargeTable_R0C0
        '
        Me.DischargeTable_R0C0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.DischargeTable_R0C0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.DischargeTable_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DischargeTable_R0C0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.DischargeTable_R0C0.Multiline = True
        Me.DischargeTable_R0C0.Name = "DischargeTable_R0C0"
        Me.DischargeTable_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.DischargeTable_R0C0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.DischargeTable_R0C0.StylePriority.UseBackColor = False
        Me.DischargeTable_R0C0.StylePriority.UseBorderColor = False
        Me.DischargeTable_R0C0.StylePriority.UseBorders = False
        Me.DischargeTable_R0C0.StylePriority.UseFont = False
        Me.DischargeTable_R0C0.StylePriority.UsePadding = False
        Me.DischargeTable_R0C0.StylePriority.UseTextAlignment = False
        Me.DischargeTable_R0C0.Text = "تاريخ الخروج"
        Me.DischargeTable_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DischargeTable_R0C0.Weight = 0.9R
        '
        'DischargeTable_R0C1
        '
        Me.DischargeTable_R0C1.BackColor = System.Drawing.Color.White
        Me.DischargeTable_R0C1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.DischargeTable_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DischargeTable_R0C1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.DischargeTable_R0C1.Multiline = True
        Me.DischargeTable_R0C1.Name = "DischargeTable_R0C1"
        Me.DischargeTable_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.DischargeTable_R0C1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.DischargeTable_R0C1.StylePriority.UseBackColor = False
        Me.DischargeTable_R0C1.StylePriority.UseBorderColor = False
        Me.DischargeTable_R0C1.StylePriority.UseBorders = False
        Me.DischargeTable_R0C1.StylePriority.UseFont = False
        Me.DischargeTable_R0C1.StylePriority.UsePadding = False
        Me.DischargeTable_R0C1.StylePriority.UseTextAlignment = False
        Me.DischargeTable_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DischargeTable_R0C1.Weight = 1.6R
        '
        'DischargeTable_R0C2
        '
        Me.DischargeTable_R0C2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.DischargeTable_R0C2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.DischargeTable_R0C2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DischargeTable_R0C2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.DischargeTable_R0C2.Multiline = True
        Me.DischargeTable_R0C2.Name = "DischargeTable_R0C2"
        Me.DischargeTable_R0C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.DischargeTable_R0C2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.DischargeTable_R0C2.StylePriority.UseBackColor = False
        Me.DischargeTable_R0C2.StylePriority.UseBorderColor = False
        Me.DischargeTable_R0C2.StylePriority.UseBorders = False
        Me.DischargeTable_R0C2.StylePriority.UseFont = False
        Me.DischargeTable_R0C2.StylePriority.UsePadding = False
        Me.DischargeTable_R0C2.StylePriority.UseTextAlignment = False
        Me.DischargeTable_R0C2.Text = "مدة الإقامة"
        Me.DischargeTable_R0C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DischargeTable_R0C2.Weight = 0.9R
        '
        'DischargeTable_R0C3
        '
        Me.DischargeTable_R0C3.BackColor = System.Drawing.Color.White
        Me.DischargeTable_R0C3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.DischargeTable_R0C3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DischargeTable_R0C3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.DischargeTable_R0C3.Multiline = True
        Me.DischargeTable_R0C3.Name = "DischargeTable_R0C3"
        Me.DischargeTable_R0C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.DischargeTable_R0C3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.DischargeTable_R0C3.StylePriority.UseBackColor = False
        Me.DischargeTable_R0C3.StylePriority.UseBorderColor = False
        Me.DischargeTable_R0C3.StylePriority.UseBorders = False
        Me.DischargeTable_R0C3.StylePriority.UseFont = False
        Me.DischargeTable_R0C3.StylePriority.UsePadding = False
        Me.DischargeTable_R0C3.StylePriority.UseTextAlignment = False
        Me.DischargeTable_R0C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DischargeTable_R0C3.Weight = 1.6R
        '
        'DischargeTable_R1C0
        '
        Me.DischargeTable_R1C0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.DischargeTable_R1C0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.DischargeTable_R1C0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DischargeTable_R1C0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.DischargeTable_R1C0.Multiline = True
        Me.DischargeTable_R1C0.Name = "DischargeTable_R1C0"
        Me.DischargeTable_R1C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.DischargeTable_R1C0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.DischargeTable_R1C0.StylePriority.UseBackColor = False
        Me.DischargeTable_R1C0.StylePriority.UseBorderColor = False
        Me.DischargeTable_R1C0.StylePriority.UseBorders = False
        Me.DischargeTable_R1C0.StylePriority.UseFont = False
        Me.DischargeTable_R1C0.StylePriority.UsePadding = False
        Me.DischargeTable_R1C0.StylePriority.UseTextAlignment = False
        Me.DischargeTable_R1C0.Text = "فاتورة الإيواء"
        Me.DischargeTable_R1C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DischargeTable_R1C0.Weight = 0.9R
        '
        'DischargeTable_R1C1
        '
        Me.DischargeTable_R1C1.BackColor = System.Drawing.Color.White
        Me.DischargeTable_R1C1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.DischargeTable_R1C1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DischargeTable_R1C1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.DischargeTable_R1C1.Multiline = True
        Me.DischargeTable_R1C1.Name = "DischargeTable_R1C1"
        Me.DischargeTable_R1C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.DischargeTable_R1C1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.DischargeTable_R1C1.StylePriority.UseBackColor = False
        Me.DischargeTable_R1C1.StylePriority.UseBorderColor = False
        Me.DischargeTable_R1C1.StylePriority.UseBorders = False
        Me.DischargeTable_R1C1.StylePriority.UseFont = False
        Me.DischargeTable_R1C1.StylePriority.UsePadding = False
        Me.DischargeTable_R1C1.StylePriority.UseTextAlignment = False
        Me.DischargeTable_R1C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DischargeTable_R1C1.Weight = 1.6R
        '
        'DischargeTable_R1C2
        '
        Me.DischargeTable_R1C2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.DischargeTable_R1C2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.DischargeTable_R1C2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DischargeTable_R1C2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.DischargeTable_R1C2.Multiline = True
        Me.DischargeTable_R1C2.Name = "DischargeTable_R1C2"
        Me.DischargeTable_R1C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.DischargeTable_R1C2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.DischargeTable_R1C2.StylePriority.UseBackColor = False
        Me.DischargeTable_R1C2.StylePriority.UseBorderColor = False
        Me.DischargeTable_R1C2.StylePriority.UseBorders = False
        Me.DischargeTable_R1C2.StylePriority.UseFont = False
        Me.DischargeTable_R1C2.StylePriority.UsePadding = False
        Me.DischargeTable_R1C2.StylePriority.UseTextAlignment = False
        Me.DischargeTable_R1C2.Text = "أيام الفاتورة"
        Me.DischargeTable_R1C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DischargeTable_R1C2.Weight = 0.9R
        '
        'DischargeTable_R1C3
        '
        Me.DischargeTable_R1C3.BackColor = System.Drawing.Color.White
        Me.DischargeTable_R1C3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.DischargeTable_R1C3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.DischargeTable_R1C3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.DischargeTable_R1C3.Multiline = True
        Me.DischargeTable_R1C3.Name = "DischargeTable_R1C3"
        Me.DischargeTable_R1C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.DischargeTable_R1C3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.DischargeTable_R1C3.StylePriority.UseBackColor = False
        Me.DischargeTable_R1C3.StylePriority.UseBorderColor = False
        Me.DischargeTable_R1C3.StylePriority.UseBorders = False
        Me.DischargeTable_R1C3.StylePriority.UseFont = False
        Me.DischargeTable_R1C3.StylePriority.UsePadding = False
        Me.DischargeTable_R1C3.StylePriority.UseTextAlignment = False
        Me.DischargeTable_R1C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.DischargeTable_R1C3.Weight = 1.6R
        '
        'NotesHead_Row0
        '
        Me.NotesHead_Row0.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.NotesHead_R0C0, Me.NotesHead_R0C1, Me.NotesHead_R0C2, Me.NotesHead_R0C3, Me.NotesHead_R0C4, Me.NotesHead_R0C5, Me.NotesHead_R0C6, Me.NotesHead_R0C7})
        Me.NotesHead_Row0.Name = "NotesHead_Row0"
        Me.NotesHead_Row0.Weight = 1.0R
        '
        'NotesHead_R0C0
        '
        Me.NotesHead_R0C0.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.NotesHead_R0C0.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NotesHead_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NotesHead_R0C0.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NotesHead_R0C0.Multiline = True
        Me.NotesHead_R0C0.Name = "NotesHead_R0C0"
        Me.NotesHead_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NotesHead_R0C0.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NotesHead_R0C0.StylePriority.UseBackColor = False
        Me.NotesHead_R0C0.StylePriority.UseBorderColor = False
        Me.NotesHead_R0C0.StylePriority.UseBorders = False
        Me.NotesHead_R0C0.StylePriority.UseFont = False
        Me.NotesHead_R0C0.StylePriority.UsePadding = False
        Me.NotesHead_R0C0.StylePriority.UseTextAlignment = False
        Me.NotesHead_R0C0.Text = "الوقت"
        Me.NotesHead_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NotesHead_R0C0.Weight = 1.3R
        '
        'NotesHead_R0C1
        '
        Me.NotesHead_R0C1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.NotesHead_R0C1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NotesHead_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NotesHead_R0C1.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NotesHead_R0C1.Multiline = True
        Me.NotesHead_R0C1.Name = "NotesHead_R0C1"
        Me.NotesHead_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NotesHead_R0C1.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NotesHead_R0C1.StylePriority.UseBackColor = False
        Me.NotesHead_R0C1.StylePriority.UseBorderColor = False
        Me.NotesHead_R0C1.StylePriority.UseBorders = False
        Me.NotesHead_R0C1.StylePriority.UseFont = False
        Me.NotesHead_R0C1.StylePriority.UsePadding = False
        Me.NotesHead_R0C1.StylePriority.UseTextAlignment = False
        Me.NotesHead_R0C1.Text = "الممرضة"
        Me.NotesHead_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NotesHead_R0C1.Weight = 1.1R
        '
        'NotesHead_R0C2
        '
        Me.NotesHead_R0C2.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.NotesHead_R0C2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NotesHead_R0C2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NotesHead_R0C2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NotesHead_R0C2.Multiline = True
        Me.NotesHead_R0C2.Name = "NotesHead_R0C2"
        Me.NotesHead_R0C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NotesHead_R0C2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NotesHead_R0C2.StylePriority.UseBackColor = False
        Me.NotesHead_R0C2.StylePriority.UseBorderColor = False
        Me.NotesHead_R0C2.StylePriority.UseBorders = False
        Me.NotesHead_R0C2.StylePriority.UseFont = False
        Me.NotesHead_R0C2.StylePriority.UsePadding = False
        Me.NotesHead_R0C2.StylePriority.UseTextAlignment = False
        Me.NotesHead_R0C2.Text = "الضغط"
        Me.NotesHead_R0C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NotesHead_R0C2.Weight = 0.8R
        '
        'NotesHead_R0C3
        '
        Me.NotesHead_R0C3.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.NotesHead_R0C3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NotesHead_R0C3.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NotesHead_R0C3.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NotesHead_R0C3.Multiline = True
        Me.NotesHead_R0C3.Name = "NotesHead_R0C3"
        Me.NotesHead_R0C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NotesHead_R0C3.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NotesHead_R0C3.StylePriority.UseBackColor = False
        Me.NotesHead_R0C3.StylePriority.UseBorderColor = False
        Me.NotesHead_R0C3.StylePriority.UseBorders = False
        Me.NotesHead_R0C3.StylePriority.UseFont = False
        Me.NotesHead_R0C3.StylePriority.UsePadding = False
        Me.NotesHead_R0C3.StylePriority.UseTextAlignment = False
        Me.NotesHead_R0C3.Text = "النبض"
        Me.NotesHead_R0C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NotesHead_R0C3.Weight = 0.7R
        '
        'NotesHead_R0C4
        '
        Me.NotesHead_R0C4.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.NotesHead_R0C4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NotesHead_R0C4.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NotesHead_R0C4.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NotesHead_R0C4.Multiline = True
        Me.NotesHead_R0C4.Name = "NotesHead_R0C4"
        Me.NotesHead_R0C4.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NotesHead_R0C4.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NotesHead_R0C4.StylePriority.UseBackColor = False
        Me.NotesHead_R0C4.StylePriority.UseBorderColor = False
        Me.NotesHead_R0C4.StylePriority.UseBorders = False
        Me.NotesHead_R0C4.StylePriority.UseFont = False
        Me.NotesHead_R0C4.StylePriority.UsePadding = False
        Me.NotesHead_R0C4.StylePriority.UseTextAlignment = False
        Me.NotesHead_R0C4.Text = "الحرارة"
        Me.NotesHead_R0C4.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NotesHead_R0C4.Weight = 0.8R
        '
        'NotesHead_R0C5
        '
        Me.NotesHead_R0C5.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.NotesHead_R0C5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NotesHead_R0C5.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NotesHead_R0C5.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NotesHead_R0C5.Multiline = True
        Me.NotesHead_R0C5.Name = "NotesHead_R0C5"
        Me.NotesHead_R0C5.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NotesHead_R0C5.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NotesHead_R0C5.StylePriority.UseBackColor = False
        Me.NotesHead_R0C5.StylePriority.UseBorderColor = False
        Me.NotesHead_R0C5.StylePriority.UseBorders = False
        Me.NotesHead_R0C5.StylePriority.UseFont = False
        Me.NotesHead_R0C5.StylePriority.UsePadding = False
        Me.NotesHead_R0C5.StylePriority.UseTextAlignment = False
        Me.NotesHead_R0C5.Text = "التنفس"
        Me.NotesHead_R0C5.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NotesHead_R0C5.Weight = 0.8R
        '
        'NotesHead_R0C6
        '
        Me.NotesHead_R0C6.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.NotesHead_R0C6.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NotesHead_R0C6.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NotesHead_R0C6.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NotesHead_R0C6.Multiline = True
        Me.NotesHead_R0C6.Name = "NotesHead_R0C6"
        Me.NotesHead_R0C6.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NotesHead_R0C6.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NotesHead_R0C6.StylePriority.UseBackColor = False
        Me.NotesHead_R0C6.StylePriority.UseBorderColor = False
        Me.NotesHead_R0C6.StylePriority.UseBorders = False
        Me.NotesHead_R0C6.StylePriority.UseFont = False
        Me.NotesHead_R0C6.StylePriority.UsePadding = False
        Me.NotesHead_R0C6.StylePriority.UseTextAlignment = False
        Me.NotesHead_R0C6.Text = "الأكسجين"
        Me.NotesHead_R0C6.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NotesHead_R0C6.Weight = 0.8R
        '
        'NotesHead_R0C7
        '
        Me.NotesHead_R0C7.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.NotesHead_R0C7.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NotesHead_R0C7.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NotesHead_R0C7.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.NotesHead_R0C7.Multiline = True
        Me.NotesHead_R0C7.Name = "NotesHead_R0C7"
        Me.NotesHead_R0C7.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NotesHead_R0C7.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NotesHead_R0C7.StylePriority.UseBackColor = False
        Me.NotesHead_R0C7.StylePriority.UseBorderColor = False
        Me.NotesHead_R0C7.StylePriority.UseBorders = False
        Me.NotesHead_R0C7.StylePriority.UseFont = False
        Me.NotesHead_R0C7.StylePriority.UsePadding = False
        Me.NotesHead_R0C7.StylePriority.UseTextAlignment = False
        Me.NotesHead_R0C7.Text = "الملاحظة"
        Me.NotesHead_R0C7.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NotesHead_R0C7.Weight = 2.4R
        '
        'NotesRow_Row0
        '
        Me.NotesRow_Row0.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.NoteCellAt, Me.NoteCellNurse, Me.NoteCellBP, Me.NoteCellPulse, Me.NoteCellTemp, Me.NoteCellResp, Me.NoteCellO2, Me.NoteCellText})
        Me.NotesRow_Row0.Name = "NotesRow_Row0"
        Me.NotesRow_Row0.Weight = 1.0R
        '
        'NoteCellAt
        '
        Me.NoteCellAt.BackColor = System.Drawing.Color.White
        Me.NoteCellAt.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NoteCellAt.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NoteCellAt.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[At]")})
        Me.NoteCellAt.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.NoteCellAt.Multiline = True
        Me.NoteCellAt.Name = "NoteCellAt"
        Me.NoteCellAt.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NoteCellAt.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NoteCellAt.StylePriority.UseBackColor = False
        Me.NoteCellAt.StylePriority.UseBorderColor = False
        Me.NoteCellAt.StylePriority.UseBorders = False
        Me.NoteCellAt.StylePriority.UseFont = False
        Me.NoteCellAt.StylePriority.UsePadding = False
        Me.NoteCellAt.StylePriority.UseTextAlignment = False
        Me.NoteCellAt.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NoteCellAt.Weight = 1.3R
        '
        'NoteCellNurse
        '
        Me.NoteCellNurse.BackColor = System.Drawing.Color.White
        Me.NoteCellNurse.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NoteCellNurse.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NoteCellNurse.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Nurse]")})
        Me.NoteCellNurse.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.NoteCellNurse.Multiline = True
        Me.NoteCellNurse.Name = "NoteCellNurse"
        Me.NoteCellNurse.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NoteCellNurse.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NoteCellNurse.StylePriority.UseBackColor = False
        Me.NoteCellNurse.StylePriority.UseBorderColor = False
        Me.NoteCellNurse.StylePriority.UseBorders = False
        Me.NoteCellNurse.StylePriority.UseFont = False
        Me.NoteCellNurse.StylePriority.UsePadding = False
        Me.NoteCellNurse.StylePriority.UseTextAlignment = False
        Me.NoteCellNurse.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NoteCellNurse.Weight = 1.1R
        '
        'NoteCellBP
        '
        Me.NoteCellBP.BackColor = System.Drawing.Color.White
        Me.NoteCellBP.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NoteCellBP.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NoteCellBP.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[BP]")})
        Me.NoteCellBP.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.NoteCellBP.Multiline = True
        Me.NoteCellBP.Name = "NoteCellBP"
        Me.NoteCellBP.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NoteCellBP.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NoteCellBP.StylePriority.UseBackColor = False
        Me.NoteCellBP.StylePriority.UseBorderColor = False
        Me.NoteCellBP.StylePriority.UseBorders = False
        Me.NoteCellBP.StylePriority.UseFont = False
        Me.NoteCellBP.StylePriority.UsePadding = False
        Me.NoteCellBP.StylePriority.UseTextAlignment = False
        Me.NoteCellBP.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NoteCellBP.Weight = 0.8R
        '
        'NoteCellPulse
        '
        Me.NoteCellPulse.BackColor = System.Drawing.Color.White
        Me.NoteCellPulse.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NoteCellPulse.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NoteCellPulse.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Pulse]")})
        Me.NoteCellPulse.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.NoteCellPulse.Multiline = True
        Me.NoteCellPulse.Name = "NoteCellPulse"
        Me.NoteCellPulse.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NoteCellPulse.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NoteCellPulse.StylePriority.UseBackColor = False
        Me.NoteCellPulse.StylePriority.UseBorderColor = False
        Me.NoteCellPulse.StylePriority.UseBorders = False
        Me.NoteCellPulse.StylePriority.UseFont = False
        Me.NoteCellPulse.StylePriority.UsePadding = False
        Me.NoteCellPulse.StylePriority.UseTextAlignment = False
        Me.NoteCellPulse.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NoteCellPulse.Weight = 0.7R
        '
        'NoteCellTemp
        '
        Me.NoteCellTemp.BackColor = System.Drawing.Color.White
        Me.NoteCellTemp.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NoteCellTemp.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NoteCellTemp.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Temp]")})
        Me.NoteCellTemp.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.NoteCellTemp.Multiline = True
        Me.NoteCellTemp.Name = "NoteCellTemp"
        Me.NoteCellTemp.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NoteCellTemp.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NoteCellTemp.StylePriority.UseBackColor = False
        Me.NoteCellTemp.StylePriority.UseBorderColor = False
        Me.NoteCellTemp.StylePriority.UseBorders = False
        Me.NoteCellTemp.StylePriority.UseFont = False
        Me.NoteCellTemp.StylePriority.UsePadding = False
        Me.NoteCellTemp.StylePriority.UseTextAlignment = False
        Me.NoteCellTemp.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NoteCellTemp.Weight = 0.8R
        '
        'NoteCellResp
        '
        Me.NoteCellResp.BackColor = System.Drawing.Color.White
        Me.NoteCellResp.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NoteCellResp.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NoteCellResp.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Resp]")})
        Me.NoteCellResp.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.NoteCellResp.Multiline = True
        Me.NoteCellResp.Name = "NoteCellResp"
        Me.NoteCellResp.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NoteCellResp.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NoteCellResp.StylePriority.UseBackColor = False
        Me.NoteCellResp.StylePriority.UseBorderColor = False
        Me.NoteCellResp.StylePriority.UseBorders = False
        Me.NoteCellResp.StylePriority.UseFont = False
        Me.NoteCellResp.StylePriority.UsePadding = False
        Me.NoteCellResp.StylePriority.UseTextAlignment = False
        Me.NoteCellResp.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NoteCellResp.Weight = 0.8R
        '
        'NoteCellO2
        '
        Me.NoteCellO2.BackColor = System.Drawing.Color.White
        Me.NoteCellO2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NoteCellO2.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NoteCellO2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[O2]")})
        Me.NoteCellO2.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.NoteCellO2.Multiline = True
        Me.NoteCellO2.Name = "NoteCellO2"
        Me.NoteCellO2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NoteCellO2.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NoteCellO2.StylePriority.UseBackColor = False
        Me.NoteCellO2.StylePriority.UseBorderColor = False
        Me.NoteCellO2.StylePriority.UseBorders = False
        Me.NoteCellO2.StylePriority.UseFont = False
        Me.NoteCellO2.StylePriority.UsePadding = False
        Me.NoteCellO2.StylePriority.UseTextAlignment = False
        Me.NoteCellO2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Me.NoteCellO2.Weight = 0.8R
        '
        'NoteCellText
        '
        Me.NoteCellText.BackColor = System.Drawing.Color.White
        Me.NoteCellText.BorderColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(206, Byte), Integer))
        Me.NoteCellText.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.NoteCellText.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Text]")})
        Me.NoteCellText.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.NoteCellText.Multiline = True
        Me.NoteCellText.Name = "NoteCellText"
        Me.NoteCellText.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 3, 3, 100.0!)
        Me.NoteCellText.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NoteCellText.StylePriority.UseBackColor = False
        Me.NoteCellText.StylePriority.UseBorderColor = False
        Me.NoteCellText.StylePriority.UseBorders = False
        Me.NoteCellText.StylePriority.UseFont = False
        Me.NoteCellText.StylePriority.UsePadding = False
        Me.NoteCellText.StylePriority.UseTextAlignment = False
        Me.NoteCellText.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopJustify
        Me.NoteCellText.Weight = 2.4R
        '
        'RptAdmissionFile
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.ReportHeader, Me.Detail, Me.DischargeReport, Me.NotesReport, Me.PageFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Tahoma", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(30.0!, 30.0!, 30.0!, 40.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RequestParameters = False
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        CType(Me.NotesHead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DischargeTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NotesRow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdmissionTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
