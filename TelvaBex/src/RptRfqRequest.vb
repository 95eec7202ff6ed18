' A DevExpress report with three shared helpers, each giving one kind of control a uniform setup.
' Header labels and value cells get their text from an expression bound at BeforePrint, while
' caption cells carry fixed bold text on a pale background. Each helper clears the StylePriority
' flags it sets, so the control's own settings override report styles.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

Public Class RptRfqRequest
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Shared Sub HeaderText(label As DevExpress.XtraReports.UI.XRLabel, name As String, expression As String,
                                  top As Single, height As Single, size As Single, bold As Boolean)
        label.Name = name
        label.LocationFloat = New DevExpress.Utils.PointFloat(0, top)
        ' The label always starts at the left edge with a fixed width of 747, so callers choose
        ' only the vertical position and the font.
        label.SizeF = New System.Drawing.SizeF(747.0!, height)
        label.Font = New DevExpress.Drawing.DXFont("Segoe UI", size, If(bold, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXFontStyle.Regular))
        label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        label.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", expression))
        label.StylePriority.UseFont = False
        label.StylePriority.UseTextAlignment = False
    End Sub

    Private Shared Sub CaptionCell(cell As DevExpress.XtraReports.UI.XRTableCell, name As String, caption As String, weight As Double)
        cell.Name = name
        cell.Text = caption
        ' Weight is this cell's share of the row width relative to the other cells. For example,
        ' weights 1 and 3 give 25% and 75%.
        cell.Weight = weight
        cell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        cell.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(245, Byte), Integer))
        cell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        cell.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        cell.StylePriority.UseFont = False
        cell.StylePriority.UseBackColor = False
        cell.StylePriority.UseTextAlignment = False
        cell.StylePriority.UsePadding = False
    End Sub

    Private Shared Sub ValueCell(cell As DevExpress.XtraReports.UI.XRTableCell, name As String, expression As String, weight As Double)
        cell.Name = name
        cell.Weight = weight
        cell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        cell.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        cell.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", expression))
        ' Font and back colour are not overridden here, so they come from the table or report
        ' style.
        cell.StylePriority.UseTextAlignment = False
        cell.StylePriority.UsePadding = False
    End Sub
End Class
