<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RptLabResultReport
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the XtraReport Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the XtraReport Designer
    'It can be modified using the XtraReport Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.PageHeader = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.CategoryHeader = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.GroupHeader = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.GroupFooter = New DevExpress.XtraReports.UI.GroupFooterBand()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.FacilityLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.FacilitySubtitle = New DevExpress.XtraReports.UI.XRLabel()
        Me.AddressLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.ColumnsHeader = New DevExpress.XtraReports.UI.XRLabel()
        Me.CategoryLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.TestLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.AccessionLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.FieldCell = New DevExpress.XtraReports.UI.XRLabel()
        Me.ValueCell = New DevExpress.XtraReports.UI.XRLabel()
        Me.UnitCell = New DevExpress.XtraReports.UI.XRLabel()
        Me.ExpectedCell = New DevExpress.XtraReports.UI.XRLabel()
        Me.NarrativeLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.PartialLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.AuthorLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.Logo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.AccessionQr = New DevExpress.XtraReports.UI.XRBarCode()
        Me.PatientTable = New DevExpress.XtraReports.UI.XRTable()
        Me.PatientRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.RequestRow = New DevExpress.XtraReports.UI.XRTableRow()
        Me.PatientCell = New DevExpress.XtraReports.UI.XRTableCell()
        Me.RequestCell = New DevExpress.XtraReports.UI.XRTableCell()
        CType(Me.PatientTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 40.0!
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 40.0!
        Me.BottomMargin.Name = "BottomMargin"
        '
        'PageHeader
        '
        Me.PageHeader.HeightF = 190.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'CategoryHeader
        '
        Me.CategoryHeader.HeightF = 28.0!
        Me.CategoryHeader.Name = "CategoryHeader"
        Me.CategoryHeader.GroupFields.Add(New DevExpress.XtraReports.UI.GroupField("CategoryOrder"))
        Me.CategoryHeader.Level = 1
        Me.CategoryHeader.RepeatEveryPage = True
        Me.CategoryHeader.GroupUnion = DevExpress.XtraReports.UI.GroupUnion.WithFirstDetail
        '
        'GroupHeader
        '
        Me.GroupHeader.HeightF = 50.0!
        Me.GroupHeader.Name = "GroupHeader"
        Me.GroupHeader.GroupFields.Add(New DevExpress.XtraReports.UI.GroupField("GroupOrder"))
        Me.GroupHeader.GroupFields.Add(New DevExpress.XtraReports.UI.GroupField("CategoryOrder"))
        Me.GroupHeader.GroupUnion = DevExpress.XtraReports.UI.GroupUnion.WithFirstDetail
        '
        'Detail
        '
        Me.Detail.HeightF = 22.0!
        Me.Detail.Name = "Detail"
        '
        'GroupFooter
        '
        Me.GroupFooter.HeightF = 26.0!
        Me.GroupFooter.Name = "GroupFooter"
        '
        'ReportFooter
        '
        Me.ReportFooter.HeightF = 50.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'FacilityLabel
        '
        Me.FacilityLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 14.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.FacilityLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.FacilityLabel.Name = "FacilityLabel"
        Me.FacilityLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.FacilityLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.FacilityLabel.SizeF = New System.Drawing.SizeF(638.0!, 29.0!)
        Me.FacilityLabel.StylePriority.UseFont = False
        Me.FacilityLabel.StylePriority.UseTextAlignment = False
        Me.FacilityLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'FacilitySubtitle
        '
        Me.FacilitySubtitle.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!)
        Me.FacilitySubtitle.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 29.0!)
        Me.FacilitySubtitle.Name = "FacilitySubtitle"
        Me.FacilitySubtitle.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.FacilitySubtitle.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.FacilitySubtitle.SizeF = New System.Drawing.SizeF(638.0!, 20.0!)
        Me.FacilitySubtitle.StylePriority.UseFont = False
        Me.FacilitySubtitle.StylePriority.UseTextAlignment = False
        Me.FacilitySubtitle.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'AddressLabel
        '
        Me.AddressLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.AddressLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 49.0!)
        Me.AddressLabel.Name = "AddressLabel"
        Me.AddressLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.AddressLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AddressLabel.SizeF = New System.Drawing.SizeF(638.0!, 19.0!)
        Me.AddressLabel.StylePriority.UseFont = False
        Me.AddressLabel.StylePriority.UseTextAlignment = False
        Me.AddressLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'ColumnsHeader
        '
        Me.ColumnsHeader.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.ColumnsHeader.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 160.0!)
        Me.ColumnsHeader.Name = "ColumnsHeader"
        Me.ColumnsHeader.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.ColumnsHeader.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.ColumnsHeader.SizeF = New System.Drawing.SizeF(727.0!, 26.0!)
        Me.ColumnsHeader.StylePriority.UseFont = False
        Me.ColumnsHeader.StylePriority.UseTextAlignment = False
        Me.ColumnsHeader.Text = "الفحص | النتيجة | الوحدة | المعدل الطبيعي"
        Me.ColumnsHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'CategoryLabel
        '
        Me.CategoryLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[CategoryName]")})
        Me.CategoryLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.CategoryLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.CategoryLabel.Name = "CategoryLabel"
        Me.CategoryLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.CategoryLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.CategoryLabel.SizeF = New System.Drawing.SizeF(727.0!, 24.0!)
        Me.CategoryLabel.StylePriority.UseFont = False
        Me.CategoryLabel.StylePriority.UseTextAlignment = False
        Me.CategoryLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'TestLabel
        '
        Me.TestLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ServiceName]")})
        Me.TestLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.TestLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.TestLabel.Name = "TestLabel"
        Me.TestLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.TestLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.TestLabel.SizeF = New System.Drawing.SizeF(727.0!, 25.0!)
        Me.TestLabel.StylePriority.UseFont = False
        Me.TestLabel.StylePriority.UseTextAlignment = False
        Me.TestLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'AccessionLabel
        '
        Me.AccessionLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Accession]")})
        Me.AccessionLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.AccessionLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 25.0!)
        Me.AccessionLabel.Name = "AccessionLabel"
        Me.AccessionLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.AccessionLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AccessionLabel.SizeF = New System.Drawing.SizeF(727.0!, 22.0!)
        Me.AccessionLabel.StylePriority.UseFont = False
        Me.AccessionLabel.StylePriority.UseTextAlignment = False
        Me.AccessionLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'FieldCell
        '
        Me.FieldCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[FieldLabel]")})
        Me.FieldCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.FieldCell.LocationFloat = New DevExpress.Utils.PointFloat(477.0!, 0.0!)
        Me.FieldCell.Name = "FieldCell"
        Me.FieldCell.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.FieldCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.FieldCell.SizeF = New System.Drawing.SizeF(250.0!, 22.0!)
        Me.FieldCell.StylePriority.UseFont = False
        Me.FieldCell.StylePriority.UseTextAlignment = False
        Me.FieldCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'ValueCell
        '
        Me.ValueCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ValueText]")})
        Me.ValueCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.ValueCell.LocationFloat = New DevExpress.Utils.PointFloat(307.0!, 0.0!)
        Me.ValueCell.Name = "ValueCell"
        Me.ValueCell.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.ValueCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.ValueCell.SizeF = New System.Drawing.SizeF(170.0!, 22.0!)
        Me.ValueCell.StylePriority.UseFont = False
        Me.ValueCell.StylePriority.UseTextAlignment = False
        Me.ValueCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'UnitCell
        '
        Me.UnitCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[UnitLabel]")})
        Me.UnitCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.UnitCell.LocationFloat = New DevExpress.Utils.PointFloat(187.0!, 0.0!)
        Me.UnitCell.Name = "UnitCell"
        Me.UnitCell.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.UnitCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.UnitCell.SizeF = New System.Drawing.SizeF(120.0!, 22.0!)
        Me.UnitCell.StylePriority.UseFont = False
        Me.UnitCell.StylePriority.UseTextAlignment = False
        Me.UnitCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'ExpectedCell
        '
        Me.ExpectedCell.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[ExpectedText]")})
        Me.ExpectedCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.ExpectedCell.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.ExpectedCell.Name = "ExpectedCell"
        Me.ExpectedCell.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.ExpectedCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.ExpectedCell.SizeF = New System.Drawing.SizeF(187.0!, 22.0!)
        Me.ExpectedCell.StylePriority.UseFont = False
        Me.ExpectedCell.StylePriority.UseTextAlignment = False
        Me.ExpectedCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'NarrativeLabel
        '
        Me.NarrativeLabel.ExpressionBindings.AddRange(New DevExpress.XtraReports.UI.ExpressionBinding() {New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[Narrative]")})
        Me.NarrativeLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.NarrativeLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 2.0!)
        Me.NarrativeLabel.Name = "NarrativeLabel"
        Me.NarrativeLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.NarrativeLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.NarrativeLabel.SizeF = New System.Drawing.SizeF(727.0!, 22.0!)
        Me.NarrativeLabel.StylePriority.UseFont = False
        Me.NarrativeLabel.StylePriority.UseTextAlignment = False
        Me.NarrativeLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.NarrativeLabel.CanGrow = True
        Me.NarrativeLabel.Multiline = True
        '
        'PartialLabel
        '
        Me.PartialLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
        Me.PartialLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 4.0!)
        Me.PartialLabel.Name = "PartialLabel"
        Me.PartialLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.PartialLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.PartialLabel.SizeF = New System.Drawing.SizeF(727.0!, 22.0!)
        Me.PartialLabel.StylePriority.UseFont = False
        Me.PartialLabel.StylePriority.UseTextAlignment = False
        Me.PartialLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'AuthorLabel
        '
        Me.AuthorLabel.Font = New DevExpress.Drawing.DXFont("Segoe UI", 8.0!)
        Me.AuthorLabel.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 28.0!)
        Me.AuthorLabel.Name = "AuthorLabel"
        Me.AuthorLabel.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.AuthorLabel.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.AuthorLabel.SizeF = New System.Drawing.SizeF(727.0!, 20.0!)
        Me.AuthorLabel.StylePriority.UseFont = False
        Me.AuthorLabel.StylePriority.UseTextAlignment = False
        Me.AuthorLabel.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        '
        'Logo
        '
        Me.Logo.LocationFloat = New DevExpress.Utils.PointFloat(649.0!, 0.0!)
        Me.Logo.Name = "Logo"
        Me.Logo.SizeF = New System.Drawing.SizeF(76.0!, 66.0!)
        Me.Logo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage
        '
        'AccessionQr
        '
        Me.AccessionQr.AutoModule = True
        Me.AccessionQr.LocationFloat = New DevExpress.Utils.PointFloat(4.0!, 76.0!)
        Me.AccessionQr.Name = "AccessionQr"
        Me.AccessionQr.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 4, 4, 100.0!)
        Me.AccessionQr.ShowText = False
        Me.AccessionQr.SizeF = New System.Drawing.SizeF(76.0!, 76.0!)
        Me.AccessionQr.Symbology = New DevExpress.XtraPrinting.BarCode.QRCodeGenerator()
        '
        'PatientTable
        '
        Me.PatientTable.LocationFloat = New DevExpress.Utils.PointFloat(100.0!, 76.0!)
        Me.PatientTable.Name = "PatientTable"
        Me.PatientTable.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.PatientRow, Me.RequestRow})
        Me.PatientTable.SizeF = New System.Drawing.SizeF(627.0!, 76.0!)
        Me.PatientRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.PatientCell})
        Me.PatientRow.Name = "PatientRow"
        Me.PatientCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.PatientCell.Multiline = True
        Me.PatientCell.Name = "PatientCell"
        Me.PatientCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.PatientCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.RequestRow.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.RequestCell})
        Me.RequestRow.Name = "RequestRow"
        Me.RequestCell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.RequestCell.Multiline = True
        Me.RequestCell.Name = "RequestCell"
        Me.RequestCell.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RequestCell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        Me.PageHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.FacilityLabel, Me.FacilitySubtitle, Me.AddressLabel, Me.ColumnsHeader, Me.Logo, Me.AccessionQr, Me.PatientTable})
        Me.CategoryHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.CategoryLabel})
        Me.GroupHeader.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.TestLabel, Me.AccessionLabel})
        Me.Detail.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.FieldCell, Me.ValueCell, Me.UnitCell, Me.ExpectedCell})
        Me.GroupFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.NarrativeLabel})
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.PartialLabel, Me.AuthorLabel})
        '
        'RptLabResultReport
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.PageHeader, Me.CategoryHeader, Me.GroupHeader, Me.Detail, Me.GroupFooter, Me.ReportFooter})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!)
        Me.Margins = New DevExpress.Drawing.DXMargins(50.0!, 50.0!, 40.0!, 40.0!)
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        CType(Me.PatientTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents PageHeader As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents CategoryHeader As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents GroupHeader As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents GroupFooter As DevExpress.XtraReports.UI.GroupFooterBand
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents FacilityLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FacilitySubtitle As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents AddressLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ColumnsHeader As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents CategoryLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TestLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents AccessionLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents FieldCell As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ValueCell As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents UnitCell As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ExpectedCell As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents NarrativeLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents PartialLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents AuthorLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents Logo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents AccessionQr As DevExpress.XtraReports.UI.XRBarCode
    Friend WithEvents PatientTable As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents PatientRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents RequestRow As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents PatientCell As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents RequestCell As DevExpress.XtraReports.UI.XRTableCell
End Class
