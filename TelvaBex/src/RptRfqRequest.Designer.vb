<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class RptRfqRequest
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Report Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Report Designer
    'It can be modified using the Report Designer.  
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
        Me.InfoRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.InfoRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.SupplierCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.SupplierValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.RequestNoCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.RequestNoValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.BookCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.BookValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DateCaption = New DevExpress.XtraReports.UI.XRTableCell()
        Me.DateValue = New DevExpress.XtraReports.UI.XRTableCell()
        Me.IntroLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.TitlesTable = New DevExpress.XtraReports.UI.XRTable()
        Me.TitlesRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.TitleNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleItem = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleUnit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleQty = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TitleNote = New DevExpress.XtraReports.UI.XRTableCell()
        Me.LinesTable = New DevExpress.XtraReports.UI.XRTable()
        Me.LinesRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.ValueNo = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueItem = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueUnit = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueQty = New DevExpress.XtraReports.UI.XRTableCell()
        Me.ValueNote = New DevExpress.XtraReports.UI.XRTableCell()
        Me.RequestNote = New DevExpress.XtraReports.UI.XRLabel()
        Me.ReplyLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.SignatureLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.FatoraTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.FatoraSubTitel = New DevExpress.XtraReports.Parameters.Parameter()
        Me.Adress = New DevExpress.XtraReports.Parameters.Parameter()
        Me.SupplierName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.RequestNo = New DevExpress.XtraReports.Parameters.Parameter()
        Me.RequestDate = New DevExpress.XtraReports.Parameters.Parameter()
        Me.BookName = New DevExpress.XtraReports.Parameters.Parameter()
        Me.NoteText = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me.InfoTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TitlesTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'FatoraTitel
        '
        Me.FatoraTitel.Name = "FatoraTitel"
        Me.FatoraTitel.Value = ""
        Me.FatoraTitel.Visible = False
        '
        'FatoraSubTitel
        '
        Me.FatoraSubTitel.Name = "FatoraSubTitel"
        Me.FatoraSubTitel.Value = ""
        Me.FatoraSubTitel.Visible = False
        '
        'Adress
        '
        Me.Adress.Name = "Adress"
        Me.Adress.Value = ""
        Me.Adress.Visible = False
        '
        'SupplierName
        '
        Me.SupplierName.Name = "SupplierName"
        Me.SupplierName.Value = ""
        Me.SupplierName.Visible = False
        '
        'RequestNo
        '
        Me.RequestNo.Name = "RequestNo"
        Me.RequestNo.Value = ""
        Me.RequestNo.Visible = False
        '
        'RequestDate
        '
        Me.RequestDate.Name = "RequestDate"
        Me.RequestDate.Value = ""
        Me.RequestDate.Visible = False
        '
        'BookName
        '
        Me.BookName.Name = "BookName"
        Me.BookName.Value = ""
        Me.BookName.Visible = False
        '
        'NoteText
        '
        Me.NoteText.Name = "NoteText"
        Me.NoteText.Value = ""
        Me.NoteText.Visible = False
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
        Me.HeaderBand.HeightF = 252.0!
        HeaderText(Me.CompanyTitle, "CompanyTitle", "?FatoraTitel", 0.0!, 26.0!, 15.0!, True)
        HeaderText(Me.CompanySubTitle, "CompanySubTitle", "?FatoraSubTitel", 26.0!, 22.0!, 11.0!, False)
        HeaderText(Me.CompanyAddress, "CompanyAddress", "?Adress", 48.0!, 22.0!, 10.0!, False)
        '
        'ReportTitle
        '
        Me.ReportTitle.Name = "ReportTitle"
        Me.ReportTitle.Text = "طلب عرض أسعار"
        Me.ReportTitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 82.0!)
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
        Me.InfoTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 128.0!)
        Me.InfoTable.SizeF = New System.Drawing.SizeF(747.0!, 56.0!)
        Me.InfoTable.Borders = DevExpress.XtraPrinting.BorderSide.All
        Me.InfoTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.InfoRow1, Me.InfoRow2})
        '
        'InfoRow1
        '
        Me.InfoRow1.Name = "InfoRow1"
        Me.InfoRow1.Weight = 1.0R
        '
        'InfoRow2
        '
        Me.InfoRow2.Name = "InfoRow2"
        Me.InfoRow2.Weight = 1.0R
        CaptionCell(Me.SupplierCaption, "SupplierCaption", "إلى المورد", 0.8)
        ValueCell(Me.SupplierValue, "SupplierValue", "?SupplierName", 2.2)
        CaptionCell(Me.RequestNoCaption, "RequestNoCaption", "رقم الطلب", 0.8)
        ValueCell(Me.RequestNoValue, "RequestNoValue", "?RequestNo", 1.2)
        CaptionCell(Me.BookCaption, "BookCaption", "الدفتر", 0.8)
        ValueCell(Me.BookValue, "BookValue", "?BookName", 2.2)
        CaptionCell(Me.DateCaption, "DateCaption", "التاريخ", 0.8)
        ValueCell(Me.DateValue, "DateValue", "?RequestDate", 1.2)
        Me.InfoRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.SupplierCaption, Me.SupplierValue, Me.RequestNoCaption, Me.RequestNoValue})
        Me.InfoRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.BookCaption, Me.BookValue, Me.DateCaption, Me.DateValue})
        '
        'IntroLabel
        '
        Me.IntroLabel.Name = "IntroLabel"
        Me.IntroLabel.Text = "نرجو تزويدنا بعرض أسعاركم للأصناف والكميات التالية:"
        Me.IntroLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 196.0!)
        Me.IntroLabel.SizeF = New System.Drawing.SizeF(747.0!, 26.0!)
        Me.IntroLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!)
        Me.IntroLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.IntroLabel.StylePriority.UseFont = False
        Me.IntroLabel.StylePriority.UseTextAlignment = False
        Me.HeaderBand.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.CompanyTitle, Me.CompanySubTitle, Me.CompanyAddress, Me.ReportTitle, Me.InfoTable, Me.IntroLabel})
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
        CaptionCell(Me.TitleNo, "TitleNo", "م", 0.4)
        CaptionCell(Me.TitleItem, "TitleItem", "الصنف", 3.2)
        CaptionCell(Me.TitleUnit, "TitleUnit", "الوحدة", 1.0R)
        CaptionCell(Me.TitleQty, "TitleQty", "الكمية المطلوبة", 1.2)
        CaptionCell(Me.TitleNote, "TitleNote", "ملاحظات المورد", 1.6)
        Me.TitlesRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.TitleNo, Me.TitleItem, Me.TitleUnit, Me.TitleQty, Me.TitleNote})
        Me.LinesHeaderBand.Controls.Add(Me.TitlesTable)
        '
        'DetailBand
        '
        Me.DetailBand.Name = "DetailBand"
        Me.DetailBand.HeightF = 28.0!
        '
        'LinesTable
        '
        Me.LinesTable.Name = "LinesTable"
        Me.LinesTable.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.LinesTable.SizeF = New System.Drawing.SizeF(747.0!, 28.0!)
        Me.LinesTable.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.LinesTable.Rows.Add(Me.LinesRow)
        '
        'LinesRow
        '
        Me.LinesRow.Name = "LinesRow"
        Me.LinesRow.Weight = 1.0R
        ValueCell(Me.ValueNo, "ValueNo", "[LineNo]", 0.4)
        ValueCell(Me.ValueItem, "ValueItem", "[ItemName]", 3.2)
        ValueCell(Me.ValueUnit, "ValueUnit", "[UnitName]", 1.0R)
        ValueCell(Me.ValueQty, "ValueQty", "FormatString('{0:#,##0.###}', [Qty])", 1.2)
        ValueCell(Me.ValueNote, "ValueNote", "''", 1.6)
        Me.ValueItem.CanGrow = True
        Me.ValueItem.WordWrap = True
        Me.LinesRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.ValueNo, Me.ValueItem, Me.ValueUnit, Me.ValueQty, Me.ValueNote})
        Me.DetailBand.Controls.Add(Me.LinesTable)
        '
        'FooterBand
        '
        Me.FooterBand.Name = "FooterBand"
        Me.FooterBand.HeightF = 150.0!
        '
        'RequestNote
        '
        Me.RequestNote.Name = "RequestNote"
        Me.RequestNote.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 12.0!)
        Me.RequestNote.SizeF = New System.Drawing.SizeF(747.0!, 24.0!)
        Me.RequestNote.CanGrow = True
        Me.RequestNote.WordWrap = True
        Me.RequestNote.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.RequestNote.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.RequestNote.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "Iif(IsNullOrEmpty(?NoteText), '', 'ملاحظة: ' + ?NoteText)"))
        Me.RequestNote.StylePriority.UseFont = False
        Me.RequestNote.StylePriority.UseTextAlignment = False
        '
        'ReplyLabel
        '
        Me.ReplyLabel.Name = "ReplyLabel"
        Me.ReplyLabel.Text = "يرجى ذكر سعر الوحدة لكل صنف ومدة التوريد وشروط الدفع ومدة صلاحية العرض."
        Me.ReplyLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 44.0!)
        Me.ReplyLabel.SizeF = New System.Drawing.SizeF(747.0!, 26.0!)
        Me.ReplyLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.ReplyLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.ReplyLabel.StylePriority.UseFont = False
        Me.ReplyLabel.StylePriority.UseTextAlignment = False
        '
        'SignatureLabel
        '
        Me.SignatureLabel.Name = "SignatureLabel"
        Me.SignatureLabel.Text = "المسؤول عن المشتريات: ............................    التوقيع: ....................."
        Me.SignatureLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 100.0!)
        Me.SignatureLabel.SizeF = New System.Drawing.SizeF(747.0!, 26.0!)
        Me.SignatureLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.SignatureLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.SignatureLabel.StylePriority.UseFont = False
        Me.SignatureLabel.StylePriority.UseTextAlignment = False
        Me.FooterBand.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.RequestNote, Me.ReplyLabel, Me.SignatureLabel})
        '
        'RptRfqRequest
        '
        Me.Name = "RptRfqRequest"
        Me.DisplayName = "طلب عرض أسعار"
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMarginBand, Me.HeaderBand, Me.LinesHeaderBand, Me.DetailBand, Me.FooterBand, Me.BottomMarginBand})
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.FatoraTitel, Me.FatoraSubTitel, Me.Adress, Me.SupplierName, Me.RequestNo, Me.RequestDate, Me.BookName, Me.NoteText})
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
    Friend WithEvents InfoRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents InfoRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents SupplierCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents SupplierValue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents RequestNoCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents RequestNoValue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents BookCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents BookValue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DateCaption As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents DateValue As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents IntroLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TitlesTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents TitlesRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents TitleNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleItem As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleUnit As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleQty As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents TitleNote As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents LinesTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents LinesRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents ValueNo As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueItem As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueUnit As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueQty As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents ValueNote As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents RequestNote As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ReplyLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SignatureLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FatoraTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents FatoraSubTitel As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents Adress As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents SupplierName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents RequestNo As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents RequestDate As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents BookName As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents NoteText As DevExpress.XtraReports.Parameters.Parameter
End Class
