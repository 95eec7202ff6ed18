' Builds the header and row styling of a DevExpress report that prints a financial statements
' package. Callers fill the header through ConfigureHeader, SetCompanyBlock and SetBalanceNote,
' and the two optional lines grow the report header as they appear. While printing, each section
' after the lowest SectionOrder starts a new page. Each detail row is styled by its RowKind
' column, and zero amounts are blanked on header and note rows.
Imports DevExpress.XtraReports.UI

Public Class RptFinancialStatementsPackage

    Public Sub ConfigureHeader(companyName As String, periodName As String, fromDate As DateTime, toDate As DateTime, frameworkName As String, isDraft As Boolean)
        ' A null or blank company name gives an empty label instead of failing on Trim.
        LblCompany.Text = If(String.IsNullOrWhiteSpace(companyName), "", companyName.Trim())
        LblTitle.Text = "حزمة القوائم المالية"
        LblPeriod.Text = String.Format("الفترة: {0:yyyy-MM-dd} إلى {1:yyyy-MM-dd}  |  {2}", fromDate, toDate, periodName)
        LblFramework.Text = frameworkName
        LblStatus.Text = If(isDraft, "مسودة غير معتمدة", "نسخة معتمدة")
        LblStatus.ForeColor = If(isDraft, Color.Firebrick, Color.DarkGreen)

        ' Only the first watermark is changed, and only when the layout defines one; an approved
        ' copy keeps it, but with empty text.
        If Me.Watermarks.Count > 0 Then
            CType(Me.Watermarks(0), DevExpress.XtraPrinting.Drawing.PageWatermark).Text = If(isDraft, "مسودة غير معتمدة", "")
            CType(Me.Watermarks(0), DevExpress.XtraPrinting.Drawing.PageWatermark).Font = New DevExpress.Drawing.DXFont("Segoe UI", 44.0!, DevExpress.Drawing.DXFontStyle.Bold)
            CType(Me.Watermarks(0), DevExpress.XtraPrinting.Drawing.PageWatermark).ForeColor = Color.LightGray
            CType(Me.Watermarks(0), DevExpress.XtraPrinting.Drawing.PageWatermark).TextTransparency = 75
            CType(Me.Watermarks(0), DevExpress.XtraPrinting.Drawing.PageWatermark).ShowBehind = True
        End If
    End Sub

    Public Sub SetCompanyBlock(subTitle As String, address As String)
        ' Blank parts are dropped before joining, so a subtitle "Head office" with a null address
        ' prints "Head office" with no trailing separator.
        Dim line = String.Join("  |  ", {(If(subTitle, "")).Trim(), (If(address, "")).Trim()}.Where(Function(part) part <> "").ToArray())
        If line = "" Then
            LblCompanyInfo.Visible = False
            Return
        End If
        LblCompanyInfo.Text = line
        LblCompanyInfo.SizeF = New SizeF(LblCompanyInfo.SizeF.Width, 18.0F)
        LblCompanyInfo.Visible = True

        ' These labels move down by the same 18 units the header grows by, and each call adds the
        ' offset again.
        For Each c In {LblTitle, LblPeriod, LblFramework, LblStatus, LblBalance}
            c.LocationFloat = New DevExpress.Utils.PointFloat(c.LocationF.X, c.LocationF.Y + 18.0F)
        Next
        ReportHeader.HeightF += 18.0F
    End Sub

    Public Sub SetBalanceNote(text As String)
        If String.IsNullOrWhiteSpace(text) Then
            LblBalance.Visible = False
            Return
        End If
        LblBalance.Text = text.Trim()
        LblBalance.SizeF = New SizeF(LblBalance.SizeF.Width, 20.0F)
        LblBalance.Visible = True
        ' The header grows 22 units against a 20-unit label, which leaves a 2-unit gap; the label
        ' itself is not moved here.
        ReportHeader.HeightF += 22.0F
    End Sub

    Private Sub SectionHeader_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles SectionHeader.BeforePrint
        Dim current As Integer
        ' A missing or unparseable SectionOrder leaves current at 0.
        Integer.TryParse(Convert.ToString(GetCurrentColumnValue("SectionOrder")), current)

        ' With no DataTable source, firstOrder equals current, so no page break is added.
        Dim firstOrder As Integer = current
        Dim table = TryCast(Me.DataSource, DataTable)
        If table IsNot Nothing AndAlso table.Rows.Count > 0 Then
            Dim minValue = table.Compute("MIN(SectionOrder)", "")
            If Not Convert.IsDBNull(minValue) Then firstOrder = Convert.ToInt32(minValue)
        End If

        ' With orders 1, 2 and 3, section 1 stays on the current page while sections 2 and 3 each
        ' start a new page.
        SectionHeader.PageBreak = If(current = firstOrder, DevExpress.XtraReports.UI.PageBreak.None, DevExpress.XtraReports.UI.PageBreak.BeforeBand)
    End Sub

    Private Sub Detail_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Detail.BeforePrint
        Dim rowKind As String = Convert.ToString(GetCurrentColumnValue("RowKind"))
        ' Font and color are reset on every row because the same DetailRow is reused, so a bold
        ' header style would otherwise carry into later rows.
        DetailRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Regular)
        DetailRow.BackColor = Color.Transparent
        Select Case rowKind
            Case "Header"
                DetailRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
                DetailRow.BackColor = Color.FromArgb(235, 242, 248)
            Case "Subtotal", "Total", "GrandTotal", "Summary"
                DetailRow.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0!, DevExpress.Drawing.DXFontStyle.Bold)
                DetailRow.BackColor = Color.FromArgb(224, 239, 224)
            Case "Warning", "Error"
                DetailRow.BackColor = Color.FromArgb(255, 237, 237)
        End Select
    End Sub

    Private Sub AmountCell_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CellCurrent.BeforePrint, CellComparative.BeforePrint
        Dim cell = TryCast(sender, XRTableCell)
        If cell Is Nothing Then Return
        Dim rowKind As String = Convert.ToString(GetCurrentColumnValue("RowKind"))
        ' One handler serves both amount cells, and the sender decides which column is read.
        Dim columnName As String = If(cell Is CellCurrent, "CurrentAmount", "ComparativeAmount")
        Dim value As Decimal
        ' Null or unparseable amounts leave value at 0, so they are blanked as well.
        Decimal.TryParse(Convert.ToString(GetCurrentColumnValue(columnName)), value)
        If (rowKind = "Header" OrElse rowKind = "Note") AndAlso value = 0D Then
            CType(cell, DevExpress.XtraReports.UI.XRFieldEmbeddableControl).Text = ""
        End If
    End Sub
End Class
