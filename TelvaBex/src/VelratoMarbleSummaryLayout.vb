' Builds, rebuilds or hides one named sub band in a DevExpress report footer that holds a marble
' summary table, a services table and an optional profit table. Apply finds or creates that sub
' band, clears its controls, then stacks a title and tables from top to bottom, keeping a running
' y offset so each block starts below the previous one. BuildTable turns headers, column weights
' and string rows into an XRTable. Clear goes through Apply, so repeated calls reuse the same band
' instead of adding another.
Imports System.Globalization

''' <summary>
''' Reusable summary and accounts-profit section for marble reports.
''' Renders a "ملخص الفاتورة" table, a services table (المصنعية) and, optionally,
''' a "حسابات الربح" table as an additional sub band inside the report footer.
''' </summary>
Public NotInheritable Class VelratoMarbleSummaryLayout
    ''' <summary>
    ''' A private constructor with only Shared members means the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Apply finds an earlier section only by this exact, case-sensitive name, so a sub band with
    ''' any other name is never reused.
    ''' </summary>
    Public Const BandName As String = "SummaryFooter"

    ''' <summary>Removes any previously rendered summary section from the report.</summary>
    Public Shared Sub Clear(report As DevExpress.XtraReports.UI.XtraReport)
        ' Reuses Apply's band lookup and empty handling with no summary and no profit.
        Apply(report, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Renders <paramref name="summary"/> below the items table inside the report footer.
    ''' When the summary is empty no band content is shown.
    ''' </summary>
    Public Shared Sub Apply(report As DevExpress.XtraReports.UI.XtraReport, summary As SilaMarbleSummary,
                            Optional profit As VelratoMarbleProfit = Nothing)
        ' Without a report footer there is nowhere to host the section, so the report is left
        ' unchanged.
        Dim reportFooter = TryCast(report.Bands.GetBandByType(GetType(DevExpress.XtraReports.UI.ReportFooterBand)),
                                   DevExpress.XtraReports.UI.ReportFooterBand)
        If reportFooter Is Nothing Then Exit Sub

        Dim band As DevExpress.XtraReports.UI.SubBand = Nothing
        ' Looks for a section left by an earlier call so it is rebuilt in place rather than
        ' duplicated.
        For Each child As DevExpress.XtraReports.UI.SubBand In reportFooter.SubBands
            If String.Equals(child.Name, BandName, StringComparison.Ordinal) Then
                band = child
            End If
        Next

        ' Profit counts only when its row table has at least one row.
        Dim hasProfit = profit IsNot Nothing AndAlso profit.Rows.Rows.Count > 0
        ' A fresh summary in place of Nothing lets the rest of the method read summary members
        ' without null checks.
        If summary Is Nothing Then summary = New SilaMarbleSummary()
        Dim empty = summary.IsEmpty AndAlso Not hasProfit

        If band Is Nothing Then
            ' With nothing to show and no earlier band, the method returns without adding an empty
            ' band.
            If empty Then Exit Sub
            band = New DevExpress.XtraReports.UI.SubBand() With {.Name = BandName}
            ' Insert the section before the DocumentFooter band, or at the end
            ' when there is none.
            Dim index = reportFooter.SubBands.Count
            ' Example: for sub bands [A, DocumentFooter, B], index becomes 1, following is
            ' [DocumentFooter, B], and after removal and re-adding the order is [A, SummaryFooter,
            ' DocumentFooter, B].
            For i = 0 To reportFooter.SubBands.Count - 1
                If String.Equals(reportFooter.SubBands(i).Name, "DocumentFooter", StringComparison.Ordinal) Then
                    index = i
                    Exit For
                End If
            Next
            ' The collection is only appended to here, so the bands from index onward are removed
            ' and re-added after the new band to place it at that position.
            Dim following = reportFooter.SubBands.Cast(Of DevExpress.XtraReports.UI.SubBand)().Skip(index).ToList()
            For Each child In following
                reportFooter.SubBands.Remove(child)
            Next
            reportFooter.SubBands.Add(band)
            For Each child In following
                reportFooter.SubBands.Add(child)
            Next
        End If

        ' A second pass rebuilds the summary (not duplicating it) and
        ' hides it again when there is nothing to show.
        band.Controls.Clear()
        ' An existing band with nothing to show stays in the footer but is hidden and takes no
        ' height.
        If empty Then
            band.Visible = False
            band.HeightF = 0
            Exit Sub
        End If

        ' Printable width is the page width minus the left and right margins, and every x and
        ' width below is measured within it.
        Dim pageWidth = CSng(report.PageWidth - report.Margins.Left - report.Margins.Right)
        Const rowHeight As Single = 19.0F
        Dim hasItems = summary.Items.Rows.Count > 0
        Dim hasServices = summary.Services.Rows.Count > 0
        ' Item + service tables are laid out side by side when both bands exist.
        Dim width = If(hasItems AndAlso hasServices, (pageWidth - 14) / 2.0F, pageWidth)
        ' The title spans y 8 to 32, so tables start at 40 when it is drawn; with only profit data
        ' y stays 8.
        Dim y As Single = 8
        If Not summary.IsEmpty Then
            Dim title As New DevExpress.XtraReports.UI.XRLabel() With {
                .Name = "SummaryTitle",
                .Text = "ملخص الفاتورة",
                .Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5F, DevExpress.Drawing.DXFontStyle.Bold),
                .LocationF = New System.Drawing.PointF(0, 8),
                .SizeF = New System.Drawing.SizeF(pageWidth, 24),
                .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter,
                .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
            }
            band.Controls.Add(title)
            y = 40.0F
        End If
        Dim maxRows = 0
        If hasItems Then
            ' Column widths are shared in proportion to the weights: with 44, 18 and 26 the name
            ' column gets half the table, or 44/114 when the amount column is added.
            Dim headers As New List(Of String)(New String() {"الرخام", "القطع", "المساحة م²"})
            Dim weights As New List(Of Single)(New Single() {44.0F, 18.0F, 26.0F})
            If summary.ShowItemAmount Then
                headers.Add("المبلغ")
                weights.Add(26.0F)
            End If
            Dim rows As New List(Of String())
            Dim totals As New List(Of Boolean)
            For Each dr As System.Data.DataRow In summary.Items.Rows
                Dim line As New List(Of String) From {
                    Convert.ToString(dr("Name")),
                    Convert.ToDecimal(dr("Pieces")).ToString("0.###", CultureInfo.CurrentCulture),
                    Convert.ToDecimal(dr("Area")).ToString("0.000", CultureInfo.CurrentCulture)
                }
                If summary.ShowItemAmount Then
                    ' A null amount leaves a blank cell; N3 prints three decimals with group
                    ' separators in the current culture.
                    line.Add(If(dr.IsNull("Amount"), String.Empty, Convert.ToDecimal(dr("Amount")).ToString("N3", CultureInfo.CurrentCulture)))
                End If
                rows.Add(line.ToArray())
                ' IsTotal marks rows that BuildTable shades and bolds.
                totals.Add(Convert.ToBoolean(dr("IsTotal")))
            Next
            ' The x value pageWidth - width right-aligns this table: on a 700-wide page with both
            ' tables, width is 343, services sit at 0 to 343 and items at 357 to 700 with a 14
            ' gap; alone, width equals pageWidth and x is 0.
            band.Controls.Add(BuildTable("SummaryMarbleTable", headers.ToArray(), weights.ToArray(), rows, totals,
                                         pageWidth - width, y, width, rowHeight))
            ' Adding one counts the header row, and keeping the maximum makes the next block clear
            ' the taller of the two tables.
            maxRows = Math.Max(maxRows, rows.Count + 1)
        End If
        If hasServices Then
            Dim headers As New List(Of String)(New String() {"المصنعية", "الكمية"})
            Dim weights As New List(Of Single)(New Single() {60.0F, 28.0F})
            If summary.ShowServiceAmount Then
                ' This column's header text comes from the summary, unlike the fixed captions.
                headers.Add(summary.ServiceAmountCaption)
                weights.Add(26.0F)
            End If
            Dim rows As New List(Of String())
            Dim totals As New List(Of Boolean)
            For Each dr As System.Data.DataRow In summary.Services.Rows
                Dim line As New List(Of String) From {
                    Convert.ToString(dr("Name")),
                    Convert.ToString(dr("QuantityText"))
                }
                If summary.ShowServiceAmount Then
                    line.Add(If(dr.IsNull("Amount"), String.Empty, Convert.ToDecimal(dr("Amount")).ToString("N3", CultureInfo.CurrentCulture)))
                End If
                rows.Add(line.ToArray())
                totals.Add(Convert.ToBoolean(dr("IsTotal")))
            Next
            band.Controls.Add(BuildTable("SummaryServicesTable", headers.ToArray(), weights.ToArray(), rows, totals,
                                         0, y, width, rowHeight))
            maxRows = Math.Max(maxRows, rows.Count + 1)
        End If
        ' Example: y 40 and a four-line items table give maxRows 5 and bottom 40 + 5 × 19 + 12 =
        ' 147.
        Dim bottom As Single = If(maxRows > 0, y + maxRows * rowHeight + 12, y)

        If hasProfit Then
            ' The profit table takes half the page once the page is wider than 420, whatever the
            ' tables above it are doing.
            Dim profitWidth As Single = If(pageWidth > 420, (pageWidth - 14) / 2.0F, pageWidth)
            Dim profitTitle As New DevExpress.XtraReports.UI.XRLabel() With {
                .Name = "SummaryProfitTitle",
                .Text = profit.Title,
                .Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.5F, DevExpress.Drawing.DXFontStyle.Bold),
                .LocationF = New System.Drawing.PointF(0, bottom + 4),
                .SizeF = New System.Drawing.SizeF(profitWidth, 24),
                .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter,
                .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
            }
            band.Controls.Add(profitTitle)
            Dim profitLines As New List(Of String())
            Dim profitTotals As New List(Of Boolean)
            For Each dr As System.Data.DataRow In profit.Rows.Rows
                profitLines.Add(New String() {Convert.ToString(dr("Caption")),
                                         Convert.ToDecimal(dr("Amount")).ToString("N3", CultureInfo.CurrentCulture)})
                profitTotals.Add(Convert.ToBoolean(dr("IsTotal")))
            Next
            ' The table starts below a 4-unit gap, the 24-unit title and a 6-unit gap, so with
            ' bottom 147 it begins at 181.
            Dim tableY As Single = bottom + 4 + 24 + 6
            band.Controls.Add(BuildTable("SummaryProfitTable", New String() {"البيان", "المبلغ"},
                                         New Single() {60.0F, 40.0F}, profitLines, profitTotals,
                                         0, tableY, profitWidth, rowHeight))
            ' Example: two profit rows from 181 end at 181 + 3 × 19 + 12 = 250.
            bottom = tableY + (profitLines.Count + 1) * rowHeight + 12
        End If
        ' The band height follows the last block drawn, and KeepTogether asks the engine not to
        ' split the section across pages.
        band.HeightF = bottom
        band.KeepTogether = True
        band.Visible = True
    End Sub

    ''' <summary>
    ''' Each line needs at least headers.Length strings and totals needs one flag per line; the
    ''' table height is rowHeight times the line count plus one for the header.
    ''' </summary>
    Private Shared Function BuildTable(name As String, headers As String(), weights As Single(),
                                       lines As List(Of String()), totals As List(Of Boolean),
                                       x As Single, y As Single, width As Single, rowHeight As Single) As DevExpress.XtraReports.UI.XRTable
        Dim table As New DevExpress.XtraReports.UI.XRTable()
        ' BeginInit and EndInit bracket the row and cell setup as one initialization.
        CType(table, System.ComponentModel.ISupportInitialize).BeginInit()
        table.Name = name
        table.LocationF = New System.Drawing.PointF(x, y)
        table.SizeF = New System.Drawing.SizeF(width, rowHeight * (lines.Count + 1))
        table.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F)
        table.Borders = DevExpress.XtraPrinting.BorderSide.All
        table.BorderColor = System.Drawing.Color.DimGray
        table.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        ' Three units of left and right padding at 100 dpi keep text off the cell borders.
        table.Padding = New DevExpress.XtraPrinting.PaddingInfo(3, 3, 0, 0, 100.0F)

        Dim header As New DevExpress.XtraReports.UI.XRTableRow() With {.Weight = 1}
        header.BackColor = System.Drawing.Color.WhiteSmoke
        header.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
        For i = 0 To headers.Length - 1
            header.Cells.Add(New DevExpress.XtraReports.UI.XRTableCell() With {
                .Text = headers(i), .Weight = weights(i), .WordWrap = False})
        Next
        table.Rows.Add(header)

        For r = 0 To lines.Count - 1
            Dim row As New DevExpress.XtraReports.UI.XRTableRow() With {.Weight = 1}
            ' Total rows get a gray background and bold text across the whole row.
            If totals(r) Then
                row.BackColor = System.Drawing.Color.Gainsboro
                row.Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.5F, DevExpress.Drawing.DXFontStyle.Bold)
            End If
            For i = 0 To headers.Length - 1
                Dim cell As New DevExpress.XtraReports.UI.XRTableCell() With {
                    .Text = lines(r)(i), .Weight = weights(i), .WordWrap = (i = 0)}
                ' The first column is left-aligned and uses its own 10-point font, so it sets bold
                ' again for total rows because its cell font replaces the row font.
                If i = 0 Then
                    cell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
                    cell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0F,
                                                              If(totals(r), DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXFontStyle.Regular))
                End If
                row.Cells.Add(cell)
            Next
            table.Rows.Add(row)
        Next

        CType(table, System.ComponentModel.ISupportInitialize).EndInit()
        Return table
    End Function
End Class
