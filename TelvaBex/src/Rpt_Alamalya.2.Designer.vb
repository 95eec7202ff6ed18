Partial Class Rpt_Alamalya
    Inherits DevExpress.XtraReports.UI.XtraReport

    'NOTE: The following procedure is required by the report designer
    'It can be modified using the report designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Detail = New DevExpress.XtraReports.UI.DetailBand()
        XrControlStyle1 = New DevExpress.XtraReports.UI.XRControlStyle()
        XrControlStyle2 = New DevExpress.XtraReports.UI.XRControlStyle()
        XrControlStyle3 = New DevExpress.XtraReports.UI.XRControlStyle()
        name1 = New DevExpress.XtraReports.Parameters.Parameter()
        name2 = New DevExpress.XtraReports.Parameters.Parameter()
        address = New DevExpress.XtraReports.Parameters.Parameter()
        ReportHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        PicLogo = New DevExpress.XtraReports.UI.XRPictureBox()
        XrLabel34 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel33 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel13 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabelOperationRef = New DevExpress.XtraReports.UI.XRLabel()
        PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        XrLabel22 = New DevExpress.XtraReports.UI.XRLabel()
        XrLabel37 = New DevExpress.XtraReports.UI.XRLabel()
        XrPageInfo1 = New DevExpress.XtraReports.UI.XRPageInfo()
        UserName = New DevExpress.XtraReports.Parameters.Parameter()
        age = New DevExpress.XtraReports.Parameters.Parameter()
        duration = New DevExpress.XtraReports.Parameters.Parameter()
        doctorsTotal = New DevExpress.XtraReports.Parameters.Parameter()
        DetailReport = New DevExpress.XtraReports.UI.DetailReportBand()
        Detail1 = New DevExpress.XtraReports.UI.DetailBand()
        TeamHeader = New DevExpress.XtraReports.UI.ReportHeaderBand()
        ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        SectionPatient = New DevExpress.XtraReports.UI.XRTable()
        TablePatient = New DevExpress.XtraReports.UI.XRTable()
        SectionOperation = New DevExpress.XtraReports.UI.XRTable()
        TableOperation = New DevExpress.XtraReports.UI.XRTable()
        SectionTeam = New DevExpress.XtraReports.UI.XRTable()
        TableTeam = New DevExpress.XtraReports.UI.XRTable()
        SectionNotes = New DevExpress.XtraReports.UI.XRTable()
        TableSignatures = New DevExpress.XtraReports.UI.XRTable()
        SectionPatientRow = New DevExpress.XtraReports.UI.XRTableRow()
        TablePatient_Row0 = New DevExpress.XtraReports.UI.XRTableRow()
        TablePatient_Row1 = New DevExpress.XtraReports.UI.XRTableRow()
        TablePatient_Row2 = New DevExpress.XtraReports.UI.XRTableRow()
        TablePatient_Row3 = New DevExpress.XtraReports.UI.XRTableRow()
        TablePatient_Row4 = New DevExpress.XtraReports.UI.XRTableRow()
        SectionOperationRow = New DevExpress.XtraReports.UI.XRTableRow()
        TableOperation_Row0 = New DevExpress.XtraReports.UI.XRTableRow()
        TableOperation_Row1 = New DevExpress.XtraReports.UI.XRTableRow()
        TableOperation_Row2 = New DevExpress.XtraReports.UI.XRTableRow()
        TableOperation_Row3 = New DevExpress.XtraReports.UI.XRTableRow()
        SectionTeamRow = New DevExpress.XtraReports.UI.XRTableRow()
        TableTeamRow = New DevExpress.XtraReports.UI.XRTableRow()
        SectionNotesRow = New DevExpress.XtraReports.UI.XRTableRow()
        SignatureLineRow = New DevExpress.XtraReports.UI.XRTableRow()
        SignatureCaptionRow = New DevExpress.XtraReports.UI.XRTableRow()
        DoctorsTotalLine = New DevExpress.XtraReports.UI.XRLabel()
        NotesText = New DevExpress.XtraReports.UI.XRLabel()
        SectionPatient_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        SectionPatient_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R0C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R0C3 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R1C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R1C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R1C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R1C3 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R2C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R2C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R2C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R2C3 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R3C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R3C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R3C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R3C3 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R4C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R4C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R4C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TablePatient_R4C3 = New DevExpress.XtraReports.UI.XRTableCell()
        SectionOperation_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        SectionOperation_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R0C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R0C3 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R1C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R1C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R1C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R1C3 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R2C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R2C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R2C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R2C3 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R3C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R3C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R3C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TableOperation_R3C3 = New DevExpress.XtraReports.UI.XRTableCell()
        SectionTeam_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        SectionTeam_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableTeam_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TableTeam_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableTeam_R0C2 = New DevExpress.XtraReports.UI.XRTableCell()
        SectionNotes_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        SectionNotes_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableSignatures_R0C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TableSignatures_R0C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableSignatures_R0C2 = New DevExpress.XtraReports.UI.XRTableCell()
        TableSignatures_R1C0 = New DevExpress.XtraReports.UI.XRTableCell()
        TableSignatures_R1C1 = New DevExpress.XtraReports.UI.XRTableCell()
        TableSignatures_R1C2 = New DevExpress.XtraReports.UI.XRTableCell()
        CType(SectionPatient, ComponentModel.ISupportInitialize).BeginInit()
        CType(TablePatient, ComponentModel.ISupportInitialize).BeginInit()
        CType(SectionOperation, ComponentModel.ISupportInitialize).BeginInit()
        CType(TableOperation, ComponentModel.ISupportInitialize).BeginInit()
        CType(SectionTeam, ComponentModel.ISupportInitialize).BeginInit()
        CType(TableTeam, ComponentModel.ISupportInitialize).BeginInit()
        CType(SectionNotes, ComponentModel.ISupportInitialize).BeginInit()
        CType(TableSignatures, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, ComponentModel.ISupportInitialize).BeginInit()
        ' 
        ' TopMargin
        ' 
        TopMargin.HeightF = 20.0F
        TopMargin.Name = "TopMargin"
        ' 
        ' BottomMargin
        ' 
        BottomMargin.HeightF = 20.0F
        BottomMargin.Name = "BottomMargin"
        ' 
        ' Detail
        ' 
        Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {SectionPatient, TablePatient, SectionOperation, TableOperation})
        Detail.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        Detail.HeightF = 320.0F
        Detail.Name = "Detail"
        Detail.StylePriority.UseFont = False
        Detail.StylePriority.UseTextAlignment = False
        Detail.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ' 
        ' SectionPatient
        ' 
        SectionPatient.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        SectionPatient.LocationFloat = New DevExpress.Utils.PointFloat(0F, 2F)
        SectionPatient.Name = "SectionPatient"
        SectionPatient.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {SectionPatientRow})
        SectionPatient.SizeF = New SizeF(786F, 26F)
        SectionPatient.StylePriority.UseFont = False
        ' 
        ' TablePatient
        ' 
        TablePatient.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        TablePatient.LocationFloat = New DevExpress.Utils.PointFloat(0F, 30F)
        TablePatient.Name = "TablePatient"
        TablePatient.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {TablePatient_Row0, TablePatient_Row1, TablePatient_Row2, TablePatient_Row3, TablePatient_Row4})
        TablePatient.SizeF = New SizeF(786F, 120F)
        TablePatient.StylePriority.UseFont = False
        ' 
        ' SectionOperation
        ' 
        SectionOperation.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        SectionOperation.LocationFloat = New DevExpress.Utils.PointFloat(0F, 156F)
        SectionOperation.Name = "SectionOperation"
        SectionOperation.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {SectionOperationRow})
        SectionOperation.SizeF = New SizeF(786F, 26F)
        SectionOperation.StylePriority.UseFont = False
        ' 
        ' TableOperation
        ' 
        TableOperation.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        TableOperation.LocationFloat = New DevExpress.Utils.PointFloat(0F, 184F)
        TableOperation.Name = "TableOperation"
        TableOperation.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {TableOperation_Row0, TableOperation_Row1, TableOperation_Row2, TableOperation_Row3})
        TableOperation.SizeF = New SizeF(786F, 96F)
        TableOperation.StylePriority.UseFont = False
        ' 
        ' SectionPatientRow
        ' 
        SectionPatientRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {SectionPatient_R0C0, SectionPatient_R0C1})
        SectionPatientRow.Weight = 1.173611111111111R
        SectionPatientRow.Name = "SectionPatientRow"
        ' 
        ' TablePatient_Row0
        ' 
        TablePatient_Row0.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TablePatient_R0C0, TablePatient_R0C1, TablePatient_R0C2, TablePatient_R0C3})
        TablePatient_Row0.Weight = 0.12207031032691398R
        TablePatient_Row0.Name = "TablePatient_Row0"
        ' 
        ' TablePatient_Row1
        ' 
        TablePatient_Row1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TablePatient_R1C0, TablePatient_R1C1, TablePatient_R1C2, TablePatient_R1C3})
        TablePatient_Row1.Weight = 0.12207032165800533R
        TablePatient_Row1.Name = "TablePatient_Row1"
        ' 
        ' TablePatient_Row2
        ' 
        TablePatient_Row2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TablePatient_R2C0, TablePatient_R2C1, TablePatient_R2C2, TablePatient_R2C3})
        TablePatient_Row2.Weight = 0.12207030939559142R
        TablePatient_Row2.Name = "TablePatient_Row2"
        ' 
        ' TablePatient_Row3
        ' 
        TablePatient_Row3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TablePatient_R3C0, TablePatient_R3C1, TablePatient_R3C2, TablePatient_R3C3})
        TablePatient_Row3.Weight = 0.12207030861948927R
        TablePatient_Row3.Name = "TablePatient_Row3"
        ' 
        ' TablePatient_Row4
        ' 
        TablePatient_Row4.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TablePatient_R4C0, TablePatient_R4C1, TablePatient_R4C2, TablePatient_R4C3})
        TablePatient_Row4.Weight = 0.1220703125R
        TablePatient_Row4.Name = "TablePatient_Row4"
        ' 
        ' SectionOperationRow
        ' 
        SectionOperationRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {SectionOperation_R0C0, SectionOperation_R0C1})
        SectionOperationRow.Weight = 1.173611111111111R
        SectionOperationRow.Name = "SectionOperationRow"
        ' 
        ' TableOperation_Row0
        ' 
        TableOperation_Row0.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TableOperation_R0C0, TableOperation_R0C1, TableOperation_R0C2, TableOperation_R0C3})
        TableOperation_Row0.Weight = 0.19753086419753085R
        TableOperation_Row0.Name = "TableOperation_Row0"
        ' 
        ' TableOperation_Row1
        ' 
        TableOperation_Row1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TableOperation_R1C0, TableOperation_R1C1, TableOperation_R1C2, TableOperation_R1C3})
        TableOperation_Row1.Weight = 0.19753086419753085R
        TableOperation_Row1.Name = "TableOperation_Row1"
        ' 
        ' TableOperation_Row2
        ' 
        TableOperation_Row2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TableOperation_R2C0, TableOperation_R2C1, TableOperation_R2C2, TableOperation_R2C3})
        TableOperation_Row2.Weight = 0.19753086419753085R
        TableOperation_Row2.Name = "TableOperation_Row2"
        ' 
        ' TableOperation_Row3
        ' 
        TableOperation_Row3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TableOperation_R3C0, TableOperation_R3C1, TableOperation_R3C2, TableOperation_R3C3})
        TableOperation_Row3.Weight = 0.19753086419753085R
        TableOperation_Row3.Name = "TableOperation_Row3"
        ' 
        ' SectionPatient_R0C0
        ' 
        SectionPatient_R0C0.BorderColor = Color.Black
        SectionPatient_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        SectionPatient_R0C0.BorderWidth = 1.5F
        SectionPatient_R0C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0F, DevExpress.Drawing.DXFontStyle.Bold)
        SectionPatient_R0C0.Name = "SectionPatient_R0C0"
        SectionPatient_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        SectionPatient_R0C0.StylePriority.UseBorderColor = False
        SectionPatient_R0C0.StylePriority.UseBorders = False
        SectionPatient_R0C0.StylePriority.UseBorderWidth = False
        SectionPatient_R0C0.StylePriority.UseFont = False
        SectionPatient_R0C0.StylePriority.UsePadding = False
        SectionPatient_R0C0.StylePriority.UseTextAlignment = False
        SectionPatient_R0C0.Text = "بيانات المريض"
        SectionPatient_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        SectionPatient_R0C0.Weight = 1.0R
        ' 
        ' SectionPatient_R0C1
        ' 
        SectionPatient_R0C1.BorderColor = Color.Black
        SectionPatient_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        SectionPatient_R0C1.BorderWidth = 1.5F
        SectionPatient_R0C1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0F, DevExpress.Drawing.DXFontStyle.Bold)
        SectionPatient_R0C1.Name = "SectionPatient_R0C1"
        SectionPatient_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        SectionPatient_R0C1.StylePriority.UseBorderColor = False
        SectionPatient_R0C1.StylePriority.UseBorders = False
        SectionPatient_R0C1.StylePriority.UseBorderWidth = False
        SectionPatient_R0C1.StylePriority.UseFont = False
        SectionPatient_R0C1.StylePriority.UsePadding = False
        SectionPatient_R0C1.StylePriority.UseTextAlignment = False
        SectionPatient_R0C1.Text = "Patient"
        SectionPatient_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        SectionPatient_R0C1.Weight = 1.0R
        ' 
        ' TablePatient_R0C0
        ' 
        TablePatient_R0C0.BorderColor = Color.Silver
        TablePatient_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R0C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R0C0.Name = "TablePatient_R0C0"
        TablePatient_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R0C0.StylePriority.UseBorderColor = False
        TablePatient_R0C0.StylePriority.UseBorders = False
        TablePatient_R0C0.StylePriority.UseFont = False
        TablePatient_R0C0.StylePriority.UsePadding = False
        TablePatient_R0C0.StylePriority.UseTextAlignment = False
        TablePatient_R0C0.Text = "رقم الحالة :"
        TablePatient_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R0C0.Weight = 0.75R
        ' 
        ' TablePatient_R0C1
        ' 
        TablePatient_R0C1.BorderColor = Color.Silver
        TablePatient_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R0C1.CanGrow = False
        TablePatient_R0C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SickNo]")})
        TablePatient_R0C1.Name = "TablePatient_R0C1"
        TablePatient_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R0C1.StylePriority.UseBorderColor = False
        TablePatient_R0C1.StylePriority.UseBorders = False
        TablePatient_R0C1.StylePriority.UsePadding = False
        TablePatient_R0C1.StylePriority.UseTextAlignment = False
        TablePatient_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R0C1.Weight = 1.25R
        TablePatient_R0C1.WordWrap = False
        ' 
        ' TablePatient_R0C2
        ' 
        TablePatient_R0C2.BorderColor = Color.Silver
        TablePatient_R0C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R0C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R0C2.Name = "TablePatient_R0C2"
        TablePatient_R0C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R0C2.StylePriority.UseBorderColor = False
        TablePatient_R0C2.StylePriority.UseBorders = False
        TablePatient_R0C2.StylePriority.UseFont = False
        TablePatient_R0C2.StylePriority.UsePadding = False
        TablePatient_R0C2.StylePriority.UseTextAlignment = False
        TablePatient_R0C2.Text = "اسم الحالة :"
        TablePatient_R0C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R0C2.Weight = 0.75R
        ' 
        ' TablePatient_R0C3
        ' 
        TablePatient_R0C3.BorderColor = Color.Silver
        TablePatient_R0C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R0C3.CanGrow = False
        TablePatient_R0C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[SickName]")})
        TablePatient_R0C3.Name = "TablePatient_R0C3"
        TablePatient_R0C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R0C3.StylePriority.UseBorderColor = False
        TablePatient_R0C3.StylePriority.UseBorders = False
        TablePatient_R0C3.StylePriority.UsePadding = False
        TablePatient_R0C3.StylePriority.UseTextAlignment = False
        TablePatient_R0C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R0C3.Weight = 1.25R
        TablePatient_R0C3.WordWrap = False
        ' 
        ' TablePatient_R1C0
        ' 
        TablePatient_R1C0.BorderColor = Color.Silver
        TablePatient_R1C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R1C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R1C0.Name = "TablePatient_R1C0"
        TablePatient_R1C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R1C0.StylePriority.UseBorderColor = False
        TablePatient_R1C0.StylePriority.UseBorders = False
        TablePatient_R1C0.StylePriority.UseFont = False
        TablePatient_R1C0.StylePriority.UsePadding = False
        TablePatient_R1C0.StylePriority.UseTextAlignment = False
        TablePatient_R1C0.Text = "العمر :"
        TablePatient_R1C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R1C0.Weight = 0.75R
        ' 
        ' TablePatient_R1C1
        ' 
        TablePatient_R1C1.BorderColor = Color.Silver
        TablePatient_R1C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R1C1.CanGrow = False
        TablePatient_R1C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?age")})
        TablePatient_R1C1.Name = "TablePatient_R1C1"
        TablePatient_R1C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R1C1.StylePriority.UseBorderColor = False
        TablePatient_R1C1.StylePriority.UseBorders = False
        TablePatient_R1C1.StylePriority.UsePadding = False
        TablePatient_R1C1.StylePriority.UseTextAlignment = False
        TablePatient_R1C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R1C1.Weight = 1.25R
        TablePatient_R1C1.WordWrap = False
        ' 
        ' TablePatient_R1C2
        ' 
        TablePatient_R1C2.BorderColor = Color.Silver
        TablePatient_R1C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R1C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R1C2.Name = "TablePatient_R1C2"
        TablePatient_R1C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R1C2.StylePriority.UseBorderColor = False
        TablePatient_R1C2.StylePriority.UseBorders = False
        TablePatient_R1C2.StylePriority.UseFont = False
        TablePatient_R1C2.StylePriority.UsePadding = False
        TablePatient_R1C2.StylePriority.UseTextAlignment = False
        TablePatient_R1C2.Text = "الجنس :"
        TablePatient_R1C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R1C2.Weight = 0.75R
        ' 
        ' TablePatient_R1C3
        ' 
        TablePatient_R1C3.BorderColor = Color.Silver
        TablePatient_R1C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R1C3.CanGrow = False
        TablePatient_R1C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Sex]")})
        TablePatient_R1C3.Name = "TablePatient_R1C3"
        TablePatient_R1C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R1C3.StylePriority.UseBorderColor = False
        TablePatient_R1C3.StylePriority.UseBorders = False
        TablePatient_R1C3.StylePriority.UsePadding = False
        TablePatient_R1C3.StylePriority.UseTextAlignment = False
        TablePatient_R1C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R1C3.Weight = 1.25R
        TablePatient_R1C3.WordWrap = False
        ' 
        ' TablePatient_R2C0
        ' 
        TablePatient_R2C0.BorderColor = Color.Silver
        TablePatient_R2C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R2C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R2C0.Name = "TablePatient_R2C0"
        TablePatient_R2C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R2C0.StylePriority.UseBorderColor = False
        TablePatient_R2C0.StylePriority.UseBorders = False
        TablePatient_R2C0.StylePriority.UseFont = False
        TablePatient_R2C0.StylePriority.UsePadding = False
        TablePatient_R2C0.StylePriority.UseTextAlignment = False
        TablePatient_R2C0.Text = "فصيلة الدم :"
        TablePatient_R2C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R2C0.Weight = 0.75R
        ' 
        ' TablePatient_R2C1
        ' 
        TablePatient_R2C1.BorderColor = Color.Silver
        TablePatient_R2C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R2C1.CanGrow = False
        TablePatient_R2C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Concat([BloodGroup], '" & ChrW(&H200E) & "')")})
        TablePatient_R2C1.Name = "TablePatient_R2C1"
        TablePatient_R2C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R2C1.StylePriority.UseBorderColor = False
        TablePatient_R2C1.StylePriority.UseBorders = False
        TablePatient_R2C1.StylePriority.UsePadding = False
        TablePatient_R2C1.StylePriority.UseTextAlignment = False
        TablePatient_R2C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R2C1.Weight = 1.25R
        TablePatient_R2C1.WordWrap = False
        ' 
        ' TablePatient_R2C2
        ' 
        TablePatient_R2C2.BorderColor = Color.Silver
        TablePatient_R2C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R2C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R2C2.Name = "TablePatient_R2C2"
        TablePatient_R2C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R2C2.StylePriority.UseBorderColor = False
        TablePatient_R2C2.StylePriority.UseBorders = False
        TablePatient_R2C2.StylePriority.UseFont = False
        TablePatient_R2C2.StylePriority.UsePadding = False
        TablePatient_R2C2.StylePriority.UseTextAlignment = False
        TablePatient_R2C2.Text = "الهاتف :"
        TablePatient_R2C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R2C2.Weight = 0.75R
        ' 
        ' TablePatient_R2C3
        ' 
        TablePatient_R2C3.BorderColor = Color.Silver
        TablePatient_R2C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R2C3.CanGrow = False
        TablePatient_R2C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Mobile]")})
        TablePatient_R2C3.Name = "TablePatient_R2C3"
        TablePatient_R2C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R2C3.StylePriority.UseBorderColor = False
        TablePatient_R2C3.StylePriority.UseBorders = False
        TablePatient_R2C3.StylePriority.UsePadding = False
        TablePatient_R2C3.StylePriority.UseTextAlignment = False
        TablePatient_R2C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R2C3.Weight = 1.25R
        TablePatient_R2C3.WordWrap = False
        ' 
        ' TablePatient_R3C0
        ' 
        TablePatient_R3C0.BorderColor = Color.Silver
        TablePatient_R3C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R3C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R3C0.Name = "TablePatient_R3C0"
        TablePatient_R3C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R3C0.StylePriority.UseBorderColor = False
        TablePatient_R3C0.StylePriority.UseBorders = False
        TablePatient_R3C0.StylePriority.UseFont = False
        TablePatient_R3C0.StylePriority.UsePadding = False
        TablePatient_R3C0.StylePriority.UseTextAlignment = False
        TablePatient_R3C0.Text = "رقم الدخول :"
        TablePatient_R3C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R3C0.Weight = 0.75R
        ' 
        ' TablePatient_R3C1
        ' 
        TablePatient_R3C1.BorderColor = Color.Silver
        TablePatient_R3C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R3C1.CanGrow = False
        TablePatient_R3C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EnterNo]")})
        TablePatient_R3C1.Name = "TablePatient_R3C1"
        TablePatient_R3C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R3C1.StylePriority.UseBorderColor = False
        TablePatient_R3C1.StylePriority.UseBorders = False
        TablePatient_R3C1.StylePriority.UsePadding = False
        TablePatient_R3C1.StylePriority.UseTextAlignment = False
        TablePatient_R3C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R3C1.Weight = 1.25R
        TablePatient_R3C1.WordWrap = False
        ' 
        ' TablePatient_R3C2
        ' 
        TablePatient_R3C2.BorderColor = Color.Silver
        TablePatient_R3C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R3C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R3C2.Name = "TablePatient_R3C2"
        TablePatient_R3C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R3C2.StylePriority.UseBorderColor = False
        TablePatient_R3C2.StylePriority.UseBorders = False
        TablePatient_R3C2.StylePriority.UseFont = False
        TablePatient_R3C2.StylePriority.UsePadding = False
        TablePatient_R3C2.StylePriority.UseTextAlignment = False
        TablePatient_R3C2.Text = "القسم :"
        TablePatient_R3C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R3C2.Weight = 0.75R
        ' 
        ' TablePatient_R3C3
        ' 
        TablePatient_R3C3.BorderColor = Color.Silver
        TablePatient_R3C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R3C3.CanGrow = False
        TablePatient_R3C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EiadaName]")})
        TablePatient_R3C3.Name = "TablePatient_R3C3"
        TablePatient_R3C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R3C3.StylePriority.UseBorderColor = False
        TablePatient_R3C3.StylePriority.UseBorders = False
        TablePatient_R3C3.StylePriority.UsePadding = False
        TablePatient_R3C3.StylePriority.UseTextAlignment = False
        TablePatient_R3C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R3C3.Weight = 1.25R
        TablePatient_R3C3.WordWrap = False
        ' 
        ' TablePatient_R4C0
        ' 
        TablePatient_R4C0.BorderColor = Color.Silver
        TablePatient_R4C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R4C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R4C0.Name = "TablePatient_R4C0"
        TablePatient_R4C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R4C0.StylePriority.UseBorderColor = False
        TablePatient_R4C0.StylePriority.UseBorders = False
        TablePatient_R4C0.StylePriority.UseFont = False
        TablePatient_R4C0.StylePriority.UsePadding = False
        TablePatient_R4C0.StylePriority.UseTextAlignment = False
        TablePatient_R4C0.Text = "الغرفة/ السرير :"
        TablePatient_R4C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R4C0.Weight = 0.75R
        ' 
        ' TablePatient_R4C1
        ' 
        TablePatient_R4C1.BorderColor = Color.Silver
        TablePatient_R4C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R4C1.CanGrow = False
        TablePatient_R4C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Concat([RoomName], ' - ', [BedNo])")})
        TablePatient_R4C1.Name = "TablePatient_R4C1"
        TablePatient_R4C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R4C1.StylePriority.UseBorderColor = False
        TablePatient_R4C1.StylePriority.UseBorders = False
        TablePatient_R4C1.StylePriority.UsePadding = False
        TablePatient_R4C1.StylePriority.UseTextAlignment = False
        TablePatient_R4C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R4C1.Weight = 1.25R
        TablePatient_R4C1.WordWrap = False
        ' 
        ' TablePatient_R4C2
        ' 
        TablePatient_R4C2.BorderColor = Color.Silver
        TablePatient_R4C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R4C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TablePatient_R4C2.Name = "TablePatient_R4C2"
        TablePatient_R4C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R4C2.StylePriority.UseBorderColor = False
        TablePatient_R4C2.StylePriority.UseBorders = False
        TablePatient_R4C2.StylePriority.UseFont = False
        TablePatient_R4C2.StylePriority.UsePadding = False
        TablePatient_R4C2.StylePriority.UseTextAlignment = False
        TablePatient_R4C2.Text = "شركة التأمين :"
        TablePatient_R4C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R4C2.Weight = 0.75R
        ' 
        ' TablePatient_R4C3
        ' 
        TablePatient_R4C3.BorderColor = Color.Silver
        TablePatient_R4C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TablePatient_R4C3.CanGrow = False
        TablePatient_R4C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ComName]")})
        TablePatient_R4C3.Name = "TablePatient_R4C3"
        TablePatient_R4C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TablePatient_R4C3.StylePriority.UseBorderColor = False
        TablePatient_R4C3.StylePriority.UseBorders = False
        TablePatient_R4C3.StylePriority.UsePadding = False
        TablePatient_R4C3.StylePriority.UseTextAlignment = False
        TablePatient_R4C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TablePatient_R4C3.Weight = 1.25R
        TablePatient_R4C3.WordWrap = False
        ' 
        ' SectionOperation_R0C0
        ' 
        SectionOperation_R0C0.BorderColor = Color.Black
        SectionOperation_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        SectionOperation_R0C0.BorderWidth = 1.5F
        SectionOperation_R0C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0F, DevExpress.Drawing.DXFontStyle.Bold)
        SectionOperation_R0C0.Name = "SectionOperation_R0C0"
        SectionOperation_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        SectionOperation_R0C0.StylePriority.UseBorderColor = False
        SectionOperation_R0C0.StylePriority.UseBorders = False
        SectionOperation_R0C0.StylePriority.UseBorderWidth = False
        SectionOperation_R0C0.StylePriority.UseFont = False
        SectionOperation_R0C0.StylePriority.UsePadding = False
        SectionOperation_R0C0.StylePriority.UseTextAlignment = False
        SectionOperation_R0C0.Text = "بيانات العملية"
        SectionOperation_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        SectionOperation_R0C0.Weight = 1.0R
        ' 
        ' SectionOperation_R0C1
        ' 
        SectionOperation_R0C1.BorderColor = Color.Black
        SectionOperation_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        SectionOperation_R0C1.BorderWidth = 1.5F
        SectionOperation_R0C1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0F, DevExpress.Drawing.DXFontStyle.Bold)
        SectionOperation_R0C1.Name = "SectionOperation_R0C1"
        SectionOperation_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        SectionOperation_R0C1.StylePriority.UseBorderColor = False
        SectionOperation_R0C1.StylePriority.UseBorders = False
        SectionOperation_R0C1.StylePriority.UseBorderWidth = False
        SectionOperation_R0C1.StylePriority.UseFont = False
        SectionOperation_R0C1.StylePriority.UsePadding = False
        SectionOperation_R0C1.StylePriority.UseTextAlignment = False
        SectionOperation_R0C1.Text = "Operation"
        SectionOperation_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        SectionOperation_R0C1.Weight = 1.0R
        ' 
        ' TableOperation_R0C0
        ' 
        TableOperation_R0C0.BorderColor = Color.Silver
        TableOperation_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R0C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableOperation_R0C0.Name = "TableOperation_R0C0"
        TableOperation_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R0C0.StylePriority.UseBorderColor = False
        TableOperation_R0C0.StylePriority.UseBorders = False
        TableOperation_R0C0.StylePriority.UseFont = False
        TableOperation_R0C0.StylePriority.UsePadding = False
        TableOperation_R0C0.StylePriority.UseTextAlignment = False
        TableOperation_R0C0.Text = "العملية :"
        TableOperation_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R0C0.Weight = 0.75R
        ' 
        ' TableOperation_R0C1
        ' 
        TableOperation_R0C1.BorderColor = Color.Silver
        TableOperation_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R0C1.CanGrow = False
        TableOperation_R0C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ItemName]")})
        TableOperation_R0C1.Name = "TableOperation_R0C1"
        TableOperation_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R0C1.StylePriority.UseBorderColor = False
        TableOperation_R0C1.StylePriority.UseBorders = False
        TableOperation_R0C1.StylePriority.UsePadding = False
        TableOperation_R0C1.StylePriority.UseTextAlignment = False
        TableOperation_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R0C1.Weight = 1.25R
        TableOperation_R0C1.WordWrap = False
        ' 
        ' TableOperation_R0C2
        ' 
        TableOperation_R0C2.BorderColor = Color.Silver
        TableOperation_R0C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R0C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableOperation_R0C2.Name = "TableOperation_R0C2"
        TableOperation_R0C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R0C2.StylePriority.UseBorderColor = False
        TableOperation_R0C2.StylePriority.UseBorders = False
        TableOperation_R0C2.StylePriority.UseFont = False
        TableOperation_R0C2.StylePriority.UsePadding = False
        TableOperation_R0C2.StylePriority.UseTextAlignment = False
        TableOperation_R0C2.Text = "التاريخ :"
        TableOperation_R0C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R0C2.Weight = 0.75R
        ' 
        ' TableOperation_R0C3
        ' 
        TableOperation_R0C3.BorderColor = Color.Silver
        TableOperation_R0C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R0C3.CanGrow = False
        TableOperation_R0C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "FormatString('{0:yyyy-MM-dd}', [SaveDate])")})
        TableOperation_R0C3.Name = "TableOperation_R0C3"
        TableOperation_R0C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R0C3.StylePriority.UseBorderColor = False
        TableOperation_R0C3.StylePriority.UseBorders = False
        TableOperation_R0C3.StylePriority.UsePadding = False
        TableOperation_R0C3.StylePriority.UseTextAlignment = False
        TableOperation_R0C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R0C3.Weight = 1.25R
        TableOperation_R0C3.WordWrap = False
        ' 
        ' TableOperation_R1C0
        ' 
        TableOperation_R1C0.BorderColor = Color.Silver
        TableOperation_R1C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R1C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableOperation_R1C0.Name = "TableOperation_R1C0"
        TableOperation_R1C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R1C0.StylePriority.UseBorderColor = False
        TableOperation_R1C0.StylePriority.UseBorders = False
        TableOperation_R1C0.StylePriority.UseFont = False
        TableOperation_R1C0.StylePriority.UsePadding = False
        TableOperation_R1C0.StylePriority.UseTextAlignment = False
        TableOperation_R1C0.Text = "البداية :"
        TableOperation_R1C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R1C0.Weight = 0.75R
        ' 
        ' TableOperation_R1C1
        ' 
        TableOperation_R1C1.BorderColor = Color.Silver
        TableOperation_R1C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R1C1.CanGrow = False
        TableOperation_R1C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EnterTime]")})
        TableOperation_R1C1.Name = "TableOperation_R1C1"
        TableOperation_R1C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R1C1.StylePriority.UseBorderColor = False
        TableOperation_R1C1.StylePriority.UseBorders = False
        TableOperation_R1C1.StylePriority.UsePadding = False
        TableOperation_R1C1.StylePriority.UseTextAlignment = False
        TableOperation_R1C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R1C1.Weight = 1.25R
        TableOperation_R1C1.WordWrap = False
        ' 
        ' TableOperation_R1C2
        ' 
        TableOperation_R1C2.BorderColor = Color.Silver
        TableOperation_R1C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R1C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableOperation_R1C2.Name = "TableOperation_R1C2"
        TableOperation_R1C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R1C2.StylePriority.UseBorderColor = False
        TableOperation_R1C2.StylePriority.UseBorders = False
        TableOperation_R1C2.StylePriority.UseFont = False
        TableOperation_R1C2.StylePriority.UsePadding = False
        TableOperation_R1C2.StylePriority.UseTextAlignment = False
        TableOperation_R1C2.Text = "النهاية :"
        TableOperation_R1C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R1C2.Weight = 0.75R
        ' 
        ' TableOperation_R1C3
        ' 
        TableOperation_R1C3.BorderColor = Color.Silver
        TableOperation_R1C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R1C3.CanGrow = False
        TableOperation_R1C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ExitTime]")})
        TableOperation_R1C3.Name = "TableOperation_R1C3"
        TableOperation_R1C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R1C3.StylePriority.UseBorderColor = False
        TableOperation_R1C3.StylePriority.UseBorders = False
        TableOperation_R1C3.StylePriority.UsePadding = False
        TableOperation_R1C3.StylePriority.UseTextAlignment = False
        TableOperation_R1C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R1C3.Weight = 1.25R
        TableOperation_R1C3.WordWrap = False
        ' 
        ' TableOperation_R2C0
        ' 
        TableOperation_R2C0.BorderColor = Color.Silver
        TableOperation_R2C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R2C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableOperation_R2C0.Name = "TableOperation_R2C0"
        TableOperation_R2C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R2C0.StylePriority.UseBorderColor = False
        TableOperation_R2C0.StylePriority.UseBorders = False
        TableOperation_R2C0.StylePriority.UseFont = False
        TableOperation_R2C0.StylePriority.UsePadding = False
        TableOperation_R2C0.StylePriority.UseTextAlignment = False
        TableOperation_R2C0.Text = "المدة :"
        TableOperation_R2C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R2C0.Weight = 0.75R
        ' 
        ' TableOperation_R2C1
        ' 
        TableOperation_R2C1.BorderColor = Color.Silver
        TableOperation_R2C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R2C1.CanGrow = False
        TableOperation_R2C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?duration")})
        TableOperation_R2C1.Name = "TableOperation_R2C1"
        TableOperation_R2C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R2C1.StylePriority.UseBorderColor = False
        TableOperation_R2C1.StylePriority.UseBorders = False
        TableOperation_R2C1.StylePriority.UsePadding = False
        TableOperation_R2C1.StylePriority.UseTextAlignment = False
        TableOperation_R2C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R2C1.Weight = 1.25R
        TableOperation_R2C1.WordWrap = False
        ' 
        ' TableOperation_R2C2
        ' 
        TableOperation_R2C2.BorderColor = Color.Silver
        TableOperation_R2C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R2C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableOperation_R2C2.Name = "TableOperation_R2C2"
        TableOperation_R2C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R2C2.StylePriority.UseBorderColor = False
        TableOperation_R2C2.StylePriority.UseBorders = False
        TableOperation_R2C2.StylePriority.UseFont = False
        TableOperation_R2C2.StylePriority.UsePadding = False
        TableOperation_R2C2.StylePriority.UseTextAlignment = False
        TableOperation_R2C2.Text = "القيمة :"
        TableOperation_R2C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R2C2.Weight = 0.75R
        ' 
        ' TableOperation_R2C3
        ' 
        TableOperation_R2C3.BorderColor = Color.Silver
        TableOperation_R2C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R2C3.CanGrow = False
        TableOperation_R2C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Alqema]")})
        TableOperation_R2C3.Name = "TableOperation_R2C3"
        TableOperation_R2C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R2C3.StylePriority.UseBorderColor = False
        TableOperation_R2C3.StylePriority.UseBorders = False
        TableOperation_R2C3.StylePriority.UsePadding = False
        TableOperation_R2C3.StylePriority.UseTextAlignment = False
        TableOperation_R2C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R2C3.Weight = 1.25R
        TableOperation_R2C3.WordWrap = False
        ' 
        ' TableOperation_R3C0
        ' 
        TableOperation_R3C0.BorderColor = Color.Silver
        TableOperation_R3C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R3C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableOperation_R3C0.Name = "TableOperation_R3C0"
        TableOperation_R3C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R3C0.StylePriority.UseBorderColor = False
        TableOperation_R3C0.StylePriority.UseBorders = False
        TableOperation_R3C0.StylePriority.UseFont = False
        TableOperation_R3C0.StylePriority.UsePadding = False
        TableOperation_R3C0.StylePriority.UseTextAlignment = False
        TableOperation_R3C0.Text = "المدفوع :"
        TableOperation_R3C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R3C0.Weight = 0.75R
        ' 
        ' TableOperation_R3C1
        ' 
        TableOperation_R3C1.BorderColor = Color.Silver
        TableOperation_R3C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R3C1.CanGrow = False
        TableOperation_R3C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Almadfo]")})
        TableOperation_R3C1.Name = "TableOperation_R3C1"
        TableOperation_R3C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R3C1.StylePriority.UseBorderColor = False
        TableOperation_R3C1.StylePriority.UseBorders = False
        TableOperation_R3C1.StylePriority.UsePadding = False
        TableOperation_R3C1.StylePriority.UseTextAlignment = False
        TableOperation_R3C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R3C1.Weight = 1.25R
        TableOperation_R3C1.WordWrap = False
        ' 
        ' TableOperation_R3C2
        ' 
        TableOperation_R3C2.BorderColor = Color.Silver
        TableOperation_R3C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R3C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableOperation_R3C2.Name = "TableOperation_R3C2"
        TableOperation_R3C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R3C2.StylePriority.UseBorderColor = False
        TableOperation_R3C2.StylePriority.UseBorders = False
        TableOperation_R3C2.StylePriority.UseFont = False
        TableOperation_R3C2.StylePriority.UsePadding = False
        TableOperation_R3C2.StylePriority.UseTextAlignment = False
        TableOperation_R3C2.Text = "نوع القسم :"
        TableOperation_R3C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R3C2.Weight = 0.75R
        ' 
        ' TableOperation_R3C3
        ' 
        TableOperation_R3C3.BorderColor = Color.Silver
        TableOperation_R3C3.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableOperation_R3C3.CanGrow = False
        TableOperation_R3C3.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[EiadaTypeName]")})
        TableOperation_R3C3.Name = "TableOperation_R3C3"
        TableOperation_R3C3.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableOperation_R3C3.StylePriority.UseBorderColor = False
        TableOperation_R3C3.StylePriority.UseBorders = False
        TableOperation_R3C3.StylePriority.UsePadding = False
        TableOperation_R3C3.StylePriority.UseTextAlignment = False
        TableOperation_R3C3.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        TableOperation_R3C3.Weight = 1.25R
        TableOperation_R3C3.WordWrap = False
        ' 
        ' XrControlStyle1
        ' 
        XrControlStyle1.BackColor = Color.Gainsboro
        XrControlStyle1.Name = "XrControlStyle1"
        XrControlStyle1.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100F)
        ' 
        ' XrControlStyle2
        ' 
        XrControlStyle2.Name = "XrControlStyle2"
        XrControlStyle2.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100F)
        ' 
        ' XrControlStyle3
        ' 
        XrControlStyle3.Name = "XrControlStyle3"
        XrControlStyle3.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100F)
        ' 
        ' name1
        ' 
        name1.AllowNull = True
        name1.Description = "name1"
        name1.Name = "name1"
        name1.Visible = False
        ' 
        ' name2
        ' 
        name2.AllowNull = True
        name2.Description = "name2"
        name2.Name = "name2"
        name2.Visible = False
        ' 
        ' address
        ' 
        address.AllowNull = True
        address.Description = "address"
        address.Name = "address"
        address.Visible = False
        ' 
        ' ReportHeader
        ' 
        ReportHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrLabelOperationRef, XrLabel13, PicLogo, XrLabel33, XrLabel34})
        ReportHeader.HeightF = 211.8382F
        ReportHeader.Name = "ReportHeader"
        ' 
        ' PicLogo
        ' 
        PicLogo.LocationFloat = New DevExpress.Utils.PointFloat(557.7805F, 0F)
        PicLogo.Name = "PicLogo"
        PicLogo.SizeF = New SizeF(229.2194F, 142.7917F)
        PicLogo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.Squeeze
        ' 
        ' XrLabel34
        ' 
        XrLabel34.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?name1")})
        XrLabel34.Font = New DevExpress.Drawing.DXFont("Segoe UI", 28.0F, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel34.LocationFloat = New DevExpress.Utils.PointFloat(11.46922F, 10.00001F)
        XrLabel34.Multiline = True
        XrLabel34.Name = "XrLabel34"
        XrLabel34.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100F)
        XrLabel34.SizeF = New SizeF(533.978F, 47.92356F)
        XrLabel34.StylePriority.UseFont = False
        XrLabel34.StylePriority.UseTextAlignment = False
        XrLabel34.Text = "XrLabel34"
        XrLabel34.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        ' 
        ' XrLabel33
        ' 
        XrLabel33.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?address")})
        XrLabel33.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0F)
        XrLabel33.LocationFloat = New DevExpress.Utils.PointFloat(14.37824F, 57.92356F)
        XrLabel33.Multiline = True
        XrLabel33.Name = "XrLabel33"
        XrLabel33.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100F)
        XrLabel33.SizeF = New SizeF(531.1523F, 27.16665F)
        XrLabel33.StylePriority.UseFont = False
        XrLabel33.StylePriority.UseTextAlignment = False
        XrLabel33.Text = "XrLabel33"
        XrLabel33.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        ' 
        ' XrLabel13
        ' 
        XrLabel13.Font = New DevExpress.Drawing.DXFont("Segoe UI", 20.0F, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel13.LocationFloat = New DevExpress.Utils.PointFloat(214.7662F, 96.364F)
        XrLabel13.Multiline = True
        XrLabel13.Name = "XrLabel13"
        XrLabel13.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100F)
        XrLabel13.SizeF = New SizeF(330F, 37.97416F)
        XrLabel13.StylePriority.UseFont = False
        XrLabel13.StylePriority.UseTextAlignment = False
        XrLabel13.Text = "تـقـريـر عـمـلـيـة جـراحـيـة"
        XrLabel13.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ' 
        ' XrLabelOperationRef
        ' 
        XrLabelOperationRef.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Concat('رقم العملية: ', [AmalyaNo], '      التاريخ: ', FormatString('{0:yyyy-MM-dd}', [SaveDate]))")})
        XrLabelOperationRef.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabelOperationRef.LocationFloat = New DevExpress.Utils.PointFloat(214.7662F, 137F)
        XrLabelOperationRef.Multiline = True
        XrLabelOperationRef.Name = "XrLabelOperationRef"
        XrLabelOperationRef.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100F)
        XrLabelOperationRef.SizeF = New SizeF(330F, 24F)
        XrLabelOperationRef.StylePriority.UseFont = False
        XrLabelOperationRef.StylePriority.UseTextAlignment = False
        XrLabelOperationRef.Text = "XrLabelOperationRef"
        XrLabelOperationRef.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ' 
        ' PageFooter
        ' 
        PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {XrPageInfo2, XrLabel22, XrLabel37, XrPageInfo1})
        PageFooter.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        PageFooter.HeightF = 37.4244F
        PageFooter.Name = "PageFooter"
        PageFooter.StylePriority.UseFont = False
        ' 
        ' XrPageInfo2
        ' 
        XrPageInfo2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0F)
        XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(668.5708F, 10F)
        XrPageInfo2.Name = "XrPageInfo2"
        XrPageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100F)
        XrPageInfo2.PageInfo = DevExpress.XtraPrinting.PageInfo.DateTime
        XrPageInfo2.SizeF = New SizeF(113.2025F, 18.83335F)
        XrPageInfo2.StylePriority.UseFont = False
        XrPageInfo2.TextFormatString = "{0:HH:mm:ss dd-MM-yyyy}"
        ' 
        ' XrLabel22
        ' 
        XrLabel22.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0F)
        XrLabel22.LocationFloat = New DevExpress.Utils.PointFloat(496.8225F, 10F)
        XrLabel22.Multiline = True
        XrLabel22.Name = "XrLabel22"
        XrLabel22.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100F)
        XrLabel22.SizeF = New SizeF(79.18625F, 18.83338F)
        XrLabel22.StylePriority.UseFont = False
        XrLabel22.Text = "اسم المستخدم :"
        ' 
        ' XrLabel37
        ' 
        XrLabel37.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?UserName")})
        XrLabel37.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0F)
        XrLabel37.LocationFloat = New DevExpress.Utils.PointFloat(576.0089F, 10F)
        XrLabel37.Multiline = True
        XrLabel37.Name = "XrLabel37"
        XrLabel37.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100F)
        XrLabel37.SizeF = New SizeF(92.48508F, 18.83334F)
        XrLabel37.StylePriority.UseFont = False
        XrLabel37.StylePriority.UseTextAlignment = False
        XrLabel37.Text = "XrLabel37"
        XrLabel37.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        ' 
        ' XrPageInfo1
        ' 
        XrPageInfo1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0F)
        XrPageInfo1.LocationFloat = New DevExpress.Utils.PointFloat(352.087F, 10F)
        XrPageInfo1.Name = "XrPageInfo1"
        XrPageInfo1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100F)
        XrPageInfo1.SizeF = New SizeF(72.22659F, 18.83335F)
        XrPageInfo1.StylePriority.UseFont = False
        XrPageInfo1.TextFormatString = "{0} / {1}"
        ' 
        ' UserName
        ' 
        UserName.AllowNull = True
        UserName.Description = "UserName"
        UserName.Name = "UserName"
        UserName.Visible = False
        ' 
        ' age
        ' 
        age.AllowNull = True
        age.Description = "age"
        age.Name = "age"
        age.Visible = False
        ' 
        ' duration
        ' 
        duration.AllowNull = True
        duration.Description = "duration"
        duration.Name = "duration"
        duration.Visible = False
        ' 
        ' doctorsTotal
        ' 
        doctorsTotal.AllowNull = True
        doctorsTotal.Description = "doctorsTotal"
        doctorsTotal.Name = "doctorsTotal"
        doctorsTotal.Visible = False
        ' 
        ' DetailReport
        ' 
        DetailReport.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Detail1, TeamHeader})
        DetailReport.Level = 0
        DetailReport.Name = "DetailReport"
        ' 
        ' TeamHeader
        ' 
        TeamHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {SectionTeam})
        TeamHeader.HeightF = 30F
        TeamHeader.Name = "TeamHeader"
        ' 
        ' Detail1
        ' 
        Detail1.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {TableTeam})
        Detail1.HeightF = 24F
        Detail1.Name = "Detail1"
        ' 
        ' SectionTeam
        ' 
        SectionTeam.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        SectionTeam.LocationFloat = New DevExpress.Utils.PointFloat(0F, 0F)
        SectionTeam.Name = "SectionTeam"
        SectionTeam.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {SectionTeamRow})
        SectionTeam.SizeF = New SizeF(786F, 26F)
        SectionTeam.StylePriority.UseFont = False
        ' 
        ' TableTeam
        ' 
        TableTeam.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        TableTeam.LocationFloat = New DevExpress.Utils.PointFloat(0F, 0F)
        TableTeam.Name = "TableTeam"
        TableTeam.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {TableTeamRow})
        TableTeam.SizeF = New SizeF(786F, 24F)
        TableTeam.StylePriority.UseFont = False
        ' 
        ' SectionTeamRow
        ' 
        SectionTeamRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {SectionTeam_R0C0, SectionTeam_R0C1})
        SectionTeamRow.Weight = 1.173611111111111R
        SectionTeamRow.Name = "SectionTeamRow"
        ' 
        ' TableTeamRow
        ' 
        TableTeamRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TableTeam_R0C0, TableTeam_R0C1, TableTeam_R0C2})
        TableTeamRow.Weight = 1.0R
        TableTeamRow.Name = "TableTeamRow"
        ' 
        ' SectionTeam_R0C0
        ' 
        SectionTeam_R0C0.BorderColor = Color.Black
        SectionTeam_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        SectionTeam_R0C0.BorderWidth = 1.5F
        SectionTeam_R0C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0F, DevExpress.Drawing.DXFontStyle.Bold)
        SectionTeam_R0C0.Name = "SectionTeam_R0C0"
        SectionTeam_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        SectionTeam_R0C0.StylePriority.UseBorderColor = False
        SectionTeam_R0C0.StylePriority.UseBorders = False
        SectionTeam_R0C0.StylePriority.UseBorderWidth = False
        SectionTeam_R0C0.StylePriority.UseFont = False
        SectionTeam_R0C0.StylePriority.UsePadding = False
        SectionTeam_R0C0.StylePriority.UseTextAlignment = False
        SectionTeam_R0C0.Text = "الفريق الطبي (الصفة | الطبيب | القيمة)"
        SectionTeam_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        SectionTeam_R0C0.Weight = 1.0R
        ' 
        ' SectionTeam_R0C1
        ' 
        SectionTeam_R0C1.BorderColor = Color.Black
        SectionTeam_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        SectionTeam_R0C1.BorderWidth = 1.5F
        SectionTeam_R0C1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0F, DevExpress.Drawing.DXFontStyle.Bold)
        SectionTeam_R0C1.Name = "SectionTeam_R0C1"
        SectionTeam_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        SectionTeam_R0C1.StylePriority.UseBorderColor = False
        SectionTeam_R0C1.StylePriority.UseBorders = False
        SectionTeam_R0C1.StylePriority.UseBorderWidth = False
        SectionTeam_R0C1.StylePriority.UseFont = False
        SectionTeam_R0C1.StylePriority.UsePadding = False
        SectionTeam_R0C1.StylePriority.UseTextAlignment = False
        SectionTeam_R0C1.Text = "Medical Team"
        SectionTeam_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        SectionTeam_R0C1.Weight = 1.0R
        ' 
        ' TableTeam_R0C0
        ' 
        TableTeam_R0C0.BorderColor = Color.Silver
        TableTeam_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableTeam_R0C0.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocType]")})
        TableTeam_R0C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        TableTeam_R0C0.Name = "TableTeam_R0C0"
        TableTeam_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableTeam_R0C0.StylePriority.UseBorderColor = False
        TableTeam_R0C0.StylePriority.UseBorders = False
        TableTeam_R0C0.StylePriority.UseFont = False
        TableTeam_R0C0.StylePriority.UsePadding = False
        TableTeam_R0C0.StylePriority.UseTextAlignment = False
        TableTeam_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableTeam_R0C0.Weight = 0.9R
        ' 
        ' TableTeam_R0C1
        ' 
        TableTeam_R0C1.BorderColor = Color.Silver
        TableTeam_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableTeam_R0C1.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocName]")})
        TableTeam_R0C1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        TableTeam_R0C1.Name = "TableTeam_R0C1"
        TableTeam_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableTeam_R0C1.StylePriority.UseBorderColor = False
        TableTeam_R0C1.StylePriority.UseBorders = False
        TableTeam_R0C1.StylePriority.UseFont = False
        TableTeam_R0C1.StylePriority.UsePadding = False
        TableTeam_R0C1.StylePriority.UseTextAlignment = False
        TableTeam_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableTeam_R0C1.Weight = 1.8R
        ' 
        ' TableTeam_R0C2
        ' 
        TableTeam_R0C2.BorderColor = Color.Silver
        TableTeam_R0C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableTeam_R0C2.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DocAlqema]")})
        TableTeam_R0C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        TableTeam_R0C2.Name = "TableTeam_R0C2"
        TableTeam_R0C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        TableTeam_R0C2.StylePriority.UseBorderColor = False
        TableTeam_R0C2.StylePriority.UseBorders = False
        TableTeam_R0C2.StylePriority.UseFont = False
        TableTeam_R0C2.StylePriority.UsePadding = False
        TableTeam_R0C2.StylePriority.UseTextAlignment = False
        TableTeam_R0C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableTeam_R0C2.Weight = 0.9R
        ' 
        ' ReportFooter
        ' 
        ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {DoctorsTotalLine, SectionNotes, NotesText, TableSignatures})
        ReportFooter.HeightF = 164F
        ReportFooter.Name = "ReportFooter"
        ' 
        ' DoctorsTotalLine
        ' 
        DoctorsTotalLine.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Concat('إجمالي نصيب الفريق الطبي: ', ?doctorsTotal)")})
        DoctorsTotalLine.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        DoctorsTotalLine.LocationFloat = New DevExpress.Utils.PointFloat(0F, 0F)
        DoctorsTotalLine.Multiline = True
        DoctorsTotalLine.Name = "DoctorsTotalLine"
        DoctorsTotalLine.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100F)
        DoctorsTotalLine.SizeF = New SizeF(786F, 24F)
        DoctorsTotalLine.StylePriority.UseFont = False
        DoctorsTotalLine.StylePriority.UsePadding = False
        DoctorsTotalLine.StylePriority.UseTextAlignment = False
        DoctorsTotalLine.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        ' 
        ' SectionNotes
        ' 
        SectionNotes.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        SectionNotes.LocationFloat = New DevExpress.Utils.PointFloat(0F, 28F)
        SectionNotes.Name = "SectionNotes"
        SectionNotes.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {SectionNotesRow})
        SectionNotes.SizeF = New SizeF(786F, 26F)
        SectionNotes.StylePriority.UseFont = False
        ' 
        ' NotesText
        ' 
        NotesText.BorderColor = Color.Silver
        NotesText.Borders = DevExpress.XtraPrinting.BorderSide.All
        NotesText.CanGrow = True
        NotesText.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Note]")})
        NotesText.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        NotesText.LocationFloat = New DevExpress.Utils.PointFloat(0F, 58F)
        NotesText.Multiline = True
        NotesText.Name = "NotesText"
        NotesText.Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 3, 3, 100F)
        NotesText.SizeF = New SizeF(786F, 40F)
        NotesText.StylePriority.UseBorderColor = False
        NotesText.StylePriority.UseBorders = False
        NotesText.StylePriority.UseFont = False
        NotesText.StylePriority.UsePadding = False
        NotesText.StylePriority.UseTextAlignment = False
        NotesText.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        NotesText.WordWrap = True
        ' 
        ' TableSignatures
        ' 
        TableSignatures.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F)
        TableSignatures.LocationFloat = New DevExpress.Utils.PointFloat(0F, 120F)
        TableSignatures.Name = "TableSignatures"
        TableSignatures.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {SignatureLineRow, SignatureCaptionRow})
        TableSignatures.SizeF = New SizeF(786F, 44F)
        TableSignatures.StylePriority.UseFont = False
        ' 
        ' SectionNotesRow
        ' 
        SectionNotesRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {SectionNotes_R0C0, SectionNotes_R0C1})
        SectionNotesRow.Weight = 1.173611111111111R
        SectionNotesRow.Name = "SectionNotesRow"
        ' 
        ' SignatureLineRow
        ' 
        SignatureLineRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TableSignatures_R0C0, TableSignatures_R0C1, TableSignatures_R0C2})
        SignatureLineRow.Weight = 0.7159763313609467R
        SignatureLineRow.Name = "SignatureLineRow"
        ' 
        ' SignatureCaptionRow
        ' 
        SignatureCaptionRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {TableSignatures_R1C0, TableSignatures_R1C1, TableSignatures_R1C2})
        SignatureCaptionRow.Weight = 0.7159763313609467R
        SignatureCaptionRow.Name = "SignatureCaptionRow"
        ' 
        ' SectionNotes_R0C0
        ' 
        SectionNotes_R0C0.BorderColor = Color.Black
        SectionNotes_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        SectionNotes_R0C0.BorderWidth = 1.5F
        SectionNotes_R0C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0F, DevExpress.Drawing.DXFontStyle.Bold)
        SectionNotes_R0C0.Name = "SectionNotes_R0C0"
        SectionNotes_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        SectionNotes_R0C0.StylePriority.UseBorderColor = False
        SectionNotes_R0C0.StylePriority.UseBorders = False
        SectionNotes_R0C0.StylePriority.UseBorderWidth = False
        SectionNotes_R0C0.StylePriority.UseFont = False
        SectionNotes_R0C0.StylePriority.UsePadding = False
        SectionNotes_R0C0.StylePriority.UseTextAlignment = False
        SectionNotes_R0C0.Text = "ملاحظات"
        SectionNotes_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        SectionNotes_R0C0.Weight = 1.0R
        ' 
        ' SectionNotes_R0C1
        ' 
        SectionNotes_R0C1.BorderColor = Color.Black
        SectionNotes_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        SectionNotes_R0C1.BorderWidth = 1.5F
        SectionNotes_R0C1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0F, DevExpress.Drawing.DXFontStyle.Bold)
        SectionNotes_R0C1.Name = "SectionNotes_R0C1"
        SectionNotes_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100F)
        SectionNotes_R0C1.StylePriority.UseBorderColor = False
        SectionNotes_R0C1.StylePriority.UseBorders = False
        SectionNotes_R0C1.StylePriority.UseBorderWidth = False
        SectionNotes_R0C1.StylePriority.UseFont = False
        SectionNotes_R0C1.StylePriority.UsePadding = False
        SectionNotes_R0C1.StylePriority.UseTextAlignment = False
        SectionNotes_R0C1.Text = "Notes"
        SectionNotes_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        SectionNotes_R0C1.Weight = 1.0R
        ' 
        ' TableSignatures_R0C0
        ' 
        TableSignatures_R0C0.BorderColor = Color.Gray
        TableSignatures_R0C0.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Dot
        TableSignatures_R0C0.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableSignatures_R0C0.Name = "TableSignatures_R0C0"
        TableSignatures_R0C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 2, 2, 100F)
        TableSignatures_R0C0.StylePriority.UseBorderColor = False
        TableSignatures_R0C0.StylePriority.UseBorderDashStyle = False
        TableSignatures_R0C0.StylePriority.UseBorders = False
        TableSignatures_R0C0.StylePriority.UsePadding = False
        TableSignatures_R0C0.StylePriority.UseTextAlignment = False
        TableSignatures_R0C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableSignatures_R0C0.Weight = 1.0R
        ' 
        ' TableSignatures_R0C1
        ' 
        TableSignatures_R0C1.BorderColor = Color.Gray
        TableSignatures_R0C1.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Dot
        TableSignatures_R0C1.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableSignatures_R0C1.Name = "TableSignatures_R0C1"
        TableSignatures_R0C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 2, 2, 100F)
        TableSignatures_R0C1.StylePriority.UseBorderColor = False
        TableSignatures_R0C1.StylePriority.UseBorderDashStyle = False
        TableSignatures_R0C1.StylePriority.UseBorders = False
        TableSignatures_R0C1.StylePriority.UsePadding = False
        TableSignatures_R0C1.StylePriority.UseTextAlignment = False
        TableSignatures_R0C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableSignatures_R0C1.Weight = 1.0R
        ' 
        ' TableSignatures_R0C2
        ' 
        TableSignatures_R0C2.BorderColor = Color.Gray
        TableSignatures_R0C2.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Dot
        TableSignatures_R0C2.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
        TableSignatures_R0C2.Name = "TableSignatures_R0C2"
        TableSignatures_R0C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 2, 2, 100F)
        TableSignatures_R0C2.StylePriority.UseBorderColor = False
        TableSignatures_R0C2.StylePriority.UseBorderDashStyle = False
        TableSignatures_R0C2.StylePriority.UseBorders = False
        TableSignatures_R0C2.StylePriority.UsePadding = False
        TableSignatures_R0C2.StylePriority.UseTextAlignment = False
        TableSignatures_R0C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableSignatures_R0C2.Weight = 1.0R
        ' 
        ' TableSignatures_R1C0
        ' 
        TableSignatures_R1C0.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableSignatures_R1C0.Name = "TableSignatures_R1C0"
        TableSignatures_R1C0.Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 2, 2, 100F)
        TableSignatures_R1C0.StylePriority.UseFont = False
        TableSignatures_R1C0.StylePriority.UsePadding = False
        TableSignatures_R1C0.StylePriority.UseTextAlignment = False
        TableSignatures_R1C0.Text = "الجراح"
        TableSignatures_R1C0.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableSignatures_R1C0.Weight = 1.0R
        ' 
        ' TableSignatures_R1C1
        ' 
        TableSignatures_R1C1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableSignatures_R1C1.Name = "TableSignatures_R1C1"
        TableSignatures_R1C1.Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 2, 2, 100F)
        TableSignatures_R1C1.StylePriority.UseFont = False
        TableSignatures_R1C1.StylePriority.UsePadding = False
        TableSignatures_R1C1.StylePriority.UseTextAlignment = False
        TableSignatures_R1C1.Text = "التخدير"
        TableSignatures_R1C1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableSignatures_R1C1.Weight = 1.0R
        ' 
        ' TableSignatures_R1C2
        ' 
        TableSignatures_R1C2.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F, DevExpress.Drawing.DXFontStyle.Bold)
        TableSignatures_R1C2.Name = "TableSignatures_R1C2"
        TableSignatures_R1C2.Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 2, 2, 100F)
        TableSignatures_R1C2.StylePriority.UseFont = False
        TableSignatures_R1C2.StylePriority.UsePadding = False
        TableSignatures_R1C2.StylePriority.UseTextAlignment = False
        TableSignatures_R1C2.Text = "الإدارة"
        TableSignatures_R1C2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        TableSignatures_R1C2.Weight = 1.0R
        ' 
        ' Rpt_Alamalya
        ' 
        Bands.AddRange(New DevExpress.XtraReports.UI.Band() {TopMargin, BottomMargin, Detail, ReportHeader, PageFooter, DetailReport, ReportFooter})
        Margins = New DevExpress.Drawing.DXMargins(19F, 20F, 20F, 20F)
        PageHeight = 1169
        PageWidth = 827
        PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        PaperName = "Custom"
        Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {name1, name2, address, UserName, age, duration, doctorsTotal})
        RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        StyleSheet.AddRange(New DevExpress.XtraReports.UI.XRControlStyle() {XrControlStyle1, XrControlStyle2, XrControlStyle3})
        TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        Version = "24.2"
        CType(SectionPatient, ComponentModel.ISupportInitialize).EndInit()
        CType(TablePatient, ComponentModel.ISupportInitialize).EndInit()
        CType(SectionOperation, ComponentModel.ISupportInitialize).EndInit()
        CType(TableOperation, ComponentModel.ISupportInitialize).EndInit()
        CType(SectionTeam, ComponentModel.ISupportInitialize).EndInit()
        CType(TableTeam, ComponentModel.ISupportInitialize).EndInit()
        CType(SectionNotes, ComponentModel.ISupportInitialize).EndInit()
        CType(TableSignatures, ComponentModel.ISupportInitialize).EndInit()
        CType(Me, ComponentModel.ISupportInitialize).EndInit()
    End Sub

End Class
