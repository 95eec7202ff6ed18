<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RptFinalAccountsStatement
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Required by the DevExpress Reporting Designer.
    'It can be modified using the Report Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.TitleBand = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.HeadingBand = New DevExpress.XtraReports.UI.PageHeaderBand()
        Me.ValuesBand = New DevExpress.XtraReports.UI.DetailBand()
        Me.CompanyLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.TitleLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.SubtitleLabel = New DevExpress.XtraReports.UI.XRLabel()
        Me.DebitHeader = New DevExpress.XtraReports.UI.XRLabel()
        Me.CreditHeader = New DevExpress.XtraReports.UI.XRLabel()
        Me.ColumnHeadings = New DevExpress.XtraReports.UI.XRTable()
        Me.Values = New DevExpress.XtraReports.UI.XRTable()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.HeightF = 28.0!
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 28.0!
        '
        'TitleBand
        '
        Me.TitleBand.HeightF = 83.0!
        ConfigureLabel(Me.CompanyLabel, "CompanyLabel", 0.0!, 0.0!, 1060.0!, 21.0!, 10.0!)
        ConfigureLabel(Me.TitleLabel, "TitleLabel", 0.0!, 22.0!, 1060.0!, 29.0!, 14.0!)
        ConfigureSubtitle(Me.SubtitleLabel, 51.0!, 1060.0!)
        Me.TitleBand.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.CompanyLabel, Me.TitleLabel, Me.SubtitleLabel})
        '
        'HeadingBand
        '
        Me.HeadingBand.HeightF = 52.0!
        ConfigureLabel(Me.DebitHeader, "DebitHeader", 0.0!, 0.0!, 530.0!, 25.0!, 11.0!)
        ConfigureLabel(Me.CreditHeader, "CreditHeader", 530.0!, 0.0!, 530.0!, 25.0!, 11.0!)
        Me.DebitHeader.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.CreditHeader.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) _
            Or DevExpress.XtraPrinting.BorderSide.Top) _
            Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.DebitHeader.BorderColor = System.Drawing.Color.Gainsboro
        Me.CreditHeader.BorderColor = System.Drawing.Color.Gainsboro
        '
        'ColumnHeadings
        '
        Me.ColumnHeadings.Name = "ColumnHeadings"
        Me.ColumnHeadings.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 25.0!)
        Me.ColumnHeadings.SizeF = New System.Drawing.SizeF(1060.0!, 27.0!)
        Me.ColumnHeadings.Font = New DevExpress.Drawing.DXFont("Segoe UI", 11.0!, DevExpress.Drawing.DXFontStyle.Bold)
        BuildCells(Me.ColumnHeadings, True)
        Me.HeadingBand.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.DebitHeader, Me.CreditHeader, Me.ColumnHeadings})
        '
        'ValuesBand
        '
        Me.ValuesBand.HeightF = 32.0!
        '
        'Values
        '
        Me.Values.Name = "Values"
        Me.Values.SizeF = New System.Drawing.SizeF(1060.0!, 32.0!)
        BuildCells(Me.Values, False)
        Me.ValuesBand.Controls.Add(Me.Values)
        '
        'RptFinalAccountsStatement
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.TitleBand, Me.HeadingBand, Me.ValuesBand})
        Me.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5!)
        Me.Landscape = True
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Margins = New DevExpress.Drawing.DXMargins(38.0!, 38.0!, 28.0!, 28.0!)
        Me.PageWidth = 1169
        Me.PageHeight = 827
        Me.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        Me.RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
        Me.Version = "24.2"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents TitleBand As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents HeadingBand As DevExpress.XtraReports.UI.PageHeaderBand
    Friend WithEvents ValuesBand As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents CompanyLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents TitleLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents SubtitleLabel As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents DebitHeader As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents CreditHeader As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents ColumnHeadings As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents Values As DevExpress.XtraReports.UI.XRTable
End Class
