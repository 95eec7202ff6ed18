' Builds a styled report from a DataTable and saves it as PDF and/or Excel files in a temporary
' folder, returning attachment records that point at those files. Write creates a fresh workbook
' for each requested format and hands its first sheet to Fill. Fill lays out a three-row banner,
' the header, the data rows, an optional totals row and an optional chart, then sets the print
' layout. Its mirror flag is True only for the PDF pass: columns are written in reverse order on a
' left-to-right sheet, while the Excel pass keeps natural order on a right-to-left sheet. Summed
' and Totals decide which numeric columns get a sum, and AddChart returns the last row it used so
' the print range covers the chart.
Imports System.Globalization
Imports System.IO
Imports DevExpress.Spreadsheet

Friend NotInheritable Class SilaAiReportFiles

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shared palette: Brand fills the header, colours the company banner text and the totals top
    ''' border, Stripe shades every second data row, and TotalFill backs the totals row.
    ''' </summary>
    Private Shared ReadOnly Brand As Color = Color.FromArgb(31, 70, 80)
    Private Shared ReadOnly Stripe As Color = Color.FromArgb(243, 246, 247)
    Private Shared ReadOnly TotalFill As Color = Color.FromArgb(219, 232, 235)

    ''' <summary>
    ''' Decimal, Double and Single columns count as money; they get two-decimal formatting and can
    ''' be summed and charted.
    ''' </summary>
    Friend Shared Function IsMoney(column As DataColumn) As Boolean
        Return column.DataType Is GetType(Decimal) OrElse column.DataType Is GetType(Double) OrElse column.DataType Is GetType(Single)
    End Function

    Private Shared Function IsInteger(column As DataColumn) As Boolean
        Return column.DataType Is GetType(Integer) OrElse column.DataType Is GetType(Long) OrElse column.DataType Is GetType(Short) OrElse column.DataType Is GetType(Byte)
    End Function

    ''' <summary>
    ''' A column is summed only when it is numeric and its ExtendedProperties hold exactly the
    ''' string "sum" under the "SilaAggregate" key; a null column or any other value, including
    ''' "Sum", returns False.
    ''' </summary>
    Private Shared Function Summed(column As DataColumn) As Boolean
        Return column IsNot Nothing _
            AndAlso (IsMoney(column) OrElse IsInteger(column)) _
            AndAlso String.Equals(TryCast(column.ExtendedProperties("SilaAggregate"), String), "sum", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns one pair per summed column, in column order, holding the column name and the decimal
    ''' sum of its non-null cells; a table with no rows yields zero for each. Fill looks these sums
    ''' up by column name.
    ''' </summary>
    Friend Shared Function Totals(table As DataTable) As IEnumerable(Of KeyValuePair(Of String, Decimal))
        Return table.Columns.Cast(Of DataColumn)().Where(AddressOf Summed).Select(Function(col) New KeyValuePair(Of String, Decimal)(col.ColumnName, table.Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r(col))).Sum(Function(r) Convert.ToDecimal(r(col), CultureInfo.InvariantCulture)))).ToList()
    End Function

    Public Shared Function Write(table As DataTable, title As String, subtitle As String, landscape As Boolean, pdf As Boolean, xlsx As Boolean, Optional chart As SilaAiChartSpec = Nothing) As List(Of SilaTelegramDocumentAttachment)
        Dim folder = Path.Combine(Path.GetTempPath(), "SilaAi", "PdfResults")
        Directory.CreateDirectory(folder)
        ' The timestamp has minute precision, so two reports with the same title in the same
        ' minute share baseName; the random suffix keeps their paths apart, while the file name
        ' shown to the user leaves it out.
        Dim baseName = SafeName(title) & "-" & DateTime.Now.ToString("yyyyMMdd-HHmm", CultureInfo.InvariantCulture)
        Dim uniq = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim atts As New List(Of SilaTelegramDocumentAttachment)()

        ' Each format gets its own workbook because Fill lays the columns out differently for PDF
        ' (mirror True) and Excel (mirror False).
        If pdf Then
            Using book As New Workbook()
                ' Row heights set later in Fill (32, 26, 20) are interpreted in points under this
                ' unit.
                book.Unit = DevExpress.Office.DocumentUnit.Point
                Fill(book.Worksheets(0), table, title, subtitle, landscape, True, chart)
                Dim p = Path.Combine(folder, baseName & "-" & uniq & ".pdf")
                book.ExportToPdf(p)
                atts.Add(New SilaTelegramDocumentAttachment() With {.DocumentPath = p, .DocumentFileName = baseName & ".pdf",
                    .DocumentCaption = title & " (PDF)", .DocumentMimeType = "application/pdf"})
            End Using
        End If

        If xlsx Then
            Using book As New Workbook()
                book.Unit = DevExpress.Office.DocumentUnit.Point
                Fill(book.Worksheets(0), table, title, subtitle, landscape, False, chart)
                Dim p = Path.Combine(folder, baseName & "-" & uniq & ".xlsx")
                book.SaveDocument(p, DocumentFormat.Xlsx)
                atts.Add(New SilaTelegramDocumentAttachment() With {.DocumentPath = p, .DocumentFileName = baseName & ".xlsx",
                    .DocumentCaption = title & " (Excel)", .DocumentMimeType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"})
            End Using
        End If

        ' The list is empty when both flags are False; when both files are made, the PDF entry
        ' comes first.
        Return atts
    End Function

    ''' <summary>
    ''' Example: a slash or colon in the title becomes a space; a 70-character title is cut to 60
    ''' and trimmed again; Nothing, or a title made only of invalid characters, falls back to a
    ''' fixed Arabic default.
    ''' </summary>
    Private Shared Function SafeName(title As String) As String
        Dim invalid = Path.GetInvalidFileNameChars()
        Dim t = New String((If(title, "")).Select(Function(ch) If(invalid.Contains(ch), " "c, ch)).ToArray()).Trim()
        If t.Length > 60 Then
            t = t.Substring(0, 60).Trim()
        End If
        Return If(t = "", "تقرير سيلا", t)
    End Function

    ''' <summary>
    ''' Uses fixed rows: 0 company banner, 1 title, 2 meta line, 3 blank, 4 header, data from 5. The
    ''' at function maps a table column to a sheet column: with mirror and 4 columns, column 0 lands
    ''' in sheet column 3 and column 3 in sheet column 0.
    ''' </summary>
    Private Shared Sub Fill(sheet As Worksheet, table As DataTable, title As String, subtitle As String, landscape As Boolean, mirror As Boolean, chart As SilaAiChartSpec)
        Dim colCount = table.Columns.Count
        ' Banners and the print range span at least four columns, so a two-column table still gets
        ' banners merged across columns 0 to 3.
        Dim lastColumn = Math.Max(colCount - 1, 3)

        Dim titleRow = 0
        Dim subtitleRow = 1
        Dim headerRow = 4
        Dim dataRow0 = 5
        ' Starts one row past the data, where the totals row goes; it is reassigned to the real
        ' last data row after the data loop. Example: 10 rows fill rows 5 to 14 and put totals on
        ' row 15.
        Dim lastDataRow = 5 + table.Rows.Count
        Dim totalsRow = lastDataRow
        Dim hasTotals As Boolean

        Dim at As Func(Of Integer, Integer) = Function(c) If(mirror, colCount - 1 - c, c)

        sheet.Name = "التقرير"
        ' The Excel file opens right-to-left with natural column order; the PDF keeps a
        ' left-to-right view and relies on at to reverse the columns.
        sheet.ActiveView.ShowRightToLeft = Not mirror
        sheet.ActiveView.ShowGridlines = False

        Dim allRange = sheet.Range.FromLTRB(0, 0, lastColumn, lastDataRow)
        allRange.Font.Name = "Segoe UI"
        allRange.Font.Size = 10
        allRange.Alignment.Vertical = SpreadsheetVerticalAlignment.Center

        ' ── قراءة بيانات المنشأة (اسم + شعار) ──
        Dim companyName As String = ""
        Dim companyLogoPath As String = ""
        ' Any failure while reading the branch info is swallowed, so the report still builds with
        ' the default banner and no logo.
        Try
            Dim bi = VelratoBranchInfoProvider.ReadInfo(Nothing)
            If bi IsNot Nothing AndAlso bi.Rows.Count > 0 Then
                companyName = Convert.ToString(bi.Rows(0)("Titel"), CultureInfo.InvariantCulture).Trim()
                companyLogoPath = Convert.ToString(bi.Rows(0)("ImagePath"), CultureInfo.InvariantCulture).Trim()
            End If
        Catch
        End Try

        ' البانر: اسم المنشأة ثم العنوان ثم سطر المعلومات
        Banner(sheet, titleRow, lastColumn, If(companyName = "", "سيلا", companyName), 15, True, Brand)
        Banner(sheet, subtitleRow, lastColumn, title, 13, True, Color.Black)
        Dim meta = (If(subtitle = "", "", subtitle & "  |  ")) & "أُعد بواسطة سيلا AI في " & DateTime.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        ' For the PDF, the meta line is wrapped in the Unicode right-to-left embedding and
        ' pop-directional-formatting marks so that Arabic text, digits and separators keep their
        ' order on the left-to-right sheet.
        Banner(sheet, 2, lastColumn, If(mirror, ChrW(&H202B) & meta & ChrW(&H202C), meta), 9, False, Color.DimGray)
        sheet.Rows(titleRow).Height = 32
        sheet.Rows(subtitleRow).Height = 26
        sheet.Rows(2).Height = 20

        ' ── إدراج شعار المنشأة (إذا كان موجوداً) ──
        If companyLogoPath <> "" AndAlso IO.File.Exists(companyLogoPath) Then
            Try
                ' The logo is anchored over the three banner rows, in the last column for the PDF
                ' and in column 0 for Excel; an image that fails to load is ignored.
                sheet.Pictures.AddPicture(companyLogoPath, sheet.Range.FromLTRB(If(mirror, lastColumn, 0), 0, If(mirror, lastColumn, 0), 2))
            Catch
            End Try
        End If

        For c = 0 To colCount - 1
            sheet(headerRow, at(c)).Value = table.Columns(c).ColumnName
        Next
        ' The header, stripe and totals ranges span columns 0 to colCount - 1 without at, because
        ' mirroring only reorders columns inside that span.
        Dim headerRange = sheet.Range.FromLTRB(0, headerRow, colCount - 1, headerRow)
        headerRange.FillColor = Brand
        headerRange.Font.Color = Color.White
        headerRange.Font.Bold = True
        headerRange.Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
        headerRange.Alignment.WrapText = True
        sheet.Rows(headerRow).Height = 26

        ' كتابة قيم البيانات
        For r = 0 To table.Rows.Count - 1
            Dim row = table.Rows(r)
            For c = 0 To colCount - 1
                Dim v = row(c)
                Dim dest = at(c)
                ' Null cells stay blank; Totals skips them as well.
                If IsDBNull(v) Then Continue For
                Dim col = table.Columns(c)
                ' Money and integer values are both stored as Double; only the number formats
                ' applied below tell them apart on screen.
                If IsMoney(col) Then
                    sheet(dataRow0 + r, dest).Value = Convert.ToDouble(v, CultureInfo.InvariantCulture)
                ElseIf IsInteger(col) Then
                    sheet(dataRow0 + r, dest).Value = Convert.ToDouble(v, CultureInfo.InvariantCulture)
                ElseIf col.DataType Is GetType(Date) Then
                    sheet(dataRow0 + r, dest).Value = DirectCast(v, DateTime)
                ElseIf col.DataType Is GetType(Boolean) Then
                    ' Booleans become Arabic yes/no text rather than spreadsheet TRUE/FALSE.
                    sheet(dataRow0 + r, dest).Value = If(DirectCast(v, Boolean), "نعم", "لا")
                Else
                    sheet(dataRow0 + r, dest).Value = Convert.ToString(v, CultureInfo.InvariantCulture)
                End If
            Next
            ' Odd indexes shade the second, fourth and later data rows.
            If r Mod 2 = 1 Then
                sheet.Range.FromLTRB(0, dataRow0 + r, colCount - 1, dataRow0 + r).FillColor = Stripe
            End If
        Next
        ' For an empty table this gives 4, equal to headerRow.
        lastDataRow = dataRow0 + table.Rows.Count - 1

        ' تنسيق أرقام/تواريخ/محاذاة لكل عمود بيانات
        For c = 0 To colCount - 1
            Dim col = table.Columns(c)
            ' The range runs through totalsRow, so a total cell inherits its column's alignment
            ' and format before it is given its own.
            Dim dColumn = sheet.Range.FromLTRB(at(c), dataRow0, at(c), totalsRow)
            If IsMoney(col) Then
                dColumn.NumberFormat = "#,##0.00"
                dColumn.Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            ElseIf IsInteger(col) Then
                dColumn.NumberFormat = "0"
                dColumn.Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            ElseIf col.DataType Is GetType(Date) Then
                dColumn.NumberFormat = "yyyy-mm-dd"
                dColumn.Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            ElseIf mirror Then
                dColumn.Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
            End If
        Next

        ' [البند 1 + advanced:withTotal] صف إجماليات ثابت ومنسق
        Dim totalCols = Enumerable.Range(0, colCount).Where(Function(c) Summed(table.Columns(c))).ToList()
        If totalCols.Count > 0 Then
            ' The label always occupies the first table column, which is why the loop below skips
            ' column 0 even when that column is summed.
            sheet(totalsRow, at(0)).Value = "الإجمالي"
            Dim totalByColumn = Totals(table).ToDictionary(Function(p) p.Key, Function(p) p.Value)
            For Each c In totalCols
                If c = 0 Then Continue For
                sheet(totalsRow, at(c)).Value = Convert.ToDouble(totalByColumn(table.Columns(c).ColumnName), CultureInfo.InvariantCulture)
                ' Integer totals show thousands separators without decimals (12345 appears as
                ' 12,345); money totals keep two decimals.
                sheet(totalsRow, at(c)).NumberFormat = If(IsInteger(table.Columns(c)), "#,##0", "#,##0.00")
            Next
            Dim totalsRangeInside = sheet.Range.FromLTRB(0, totalsRow, colCount - 1, totalsRow)
            totalsRangeInside.FillColor = TotalFill
            totalsRangeInside.Font.Bold = True
            totalsRangeInside.Borders.TopBorder.LineStyle = BorderLineStyle.Thin
            totalsRangeInside.Borders.TopBorder.Color = Brand
            sheet.Rows(totalsRow).Height = 26
            hasTotals = True
        End If

        ' [بند 5] ضبط عرض الأعمدة تلقائياً.
        sheet.Range.FromLTRB(0, headerRow, colCount - 1, Math.Max(lastDataRow, headerRow)).AutoFitColumns()
        ' [بند 4] منع العرض الضيّق مع تقييد عرض النص الطويل.
        For c = 0 To colCount - 1
            Dim w = sheet.Columns(at(c)).WidthInCharacters
            ' Adds two characters to the autofit width and clamps the result to 10..48: a width of
            ' 5 becomes 10, 30 becomes 32, and 60 becomes 48, after which long text wraps inside
            ' the capped width.
            sheet.Columns(at(c)).WidthInCharacters = Math.Min(Math.Max(w + 2, 10), 48)
        Next
        If table.Rows.Count > 0 Then
            sheet.Range.FromLTRB(0, dataRow0, colCount - 1, lastDataRow).Alignment.WrapText = True
        End If
        sheet.FreezeRows(headerRow)

        ' [بند 3 + advanced:chart] إضافة المخطط قبل تحديد منطقة الطباعة حتى يدخل ضمنها.
        Dim lastRow As Integer = If(hasTotals, totalsRow, lastDataRow)
        ' The chart starts two rows below, leaving one blank row; AddChart returns its bottom row,
        ' or topRow - 2 (the unchanged value) when the spec cannot be used.
        If chart IsNot Nothing AndAlso table.Rows.Count > 0 Then lastRow = AddChart(sheet, table, chart, title, headerRow, dataRow0, lastRow + 2, lastColumn, at)
        sheet.SetPrintRange(sheet.Range.FromLTRB(0, titleRow, lastColumn, lastRow))
        sheet.ActiveView.Orientation = If(landscape, PageOrientation.Landscape, PageOrientation.Portrait)
        ' These settings fit the print to one page wide and any number of pages tall.
        sheet.PrintOptions.FitToPage = True
        sheet.PrintOptions.FitToWidth = 1
        sheet.PrintOptions.FitToHeight = 0
        Try
            ' تكرار صف العناوين في أعلى كل صفحة مطبوعة.
            sheet.DefinedNames.Add("_xlnm.Print_Titles", "'" & sheet.Name & "'!$" & (headerRow + 1).ToString(CultureInfo.InvariantCulture) & ":$" & (headerRow + 1).ToString(CultureInfo.InvariantCulture))
        Catch
        End Try

        ' [بند 9] ترقيم الصفحات في ذيل الصفحة.
        Try
            ' &P and &N are the footer codes for the current page and the page count.
            sheet.HeaderFooterOptions.OddFooter.Center = "&P / &N"
            If mirror Then sheet.HeaderFooterOptions.OddFooter.Left = "Sila ERP" Else sheet.HeaderFooterOptions.OddFooter.Right = "Sila ERP"
        Catch
        End Try
    End Sub

    ' إضافة مخطط (خطي / أعمدة / دائري) أسفل الجدول.
    Private Shared Function AddChart(sheet As Worksheet, table As DataTable, spec As SilaAiChartSpec, title As String, headerRow As Integer, firstDataRow As Integer, topRow As Integer, lastColumn As Integer, at As Func(Of Integer, Integer)) As Integer
        ' Uses at least two points and never more than there are rows: with 10 rows, a MaxPoints
        ' of 0 gives 2 and a MaxPoints of 50 gives 10. The points always start at the first data
        ' row.
        Dim points = Math.Min(table.Rows.Count, Math.Max(2, spec.MaxPoints))
        ' Keeps up to three in-range numeric columns in spec order; indexes that are out of range
        ' or point at non-numeric columns are dropped without error.
        Dim valueColumns = spec.ValueColumns.Where(Function(c) c >= 0 AndAlso c < table.Columns.Count AndAlso (IsMoney(table.Columns(c)) OrElse IsInteger(table.Columns(c)))).Take(3).ToList()
        If valueColumns.Count = 0 OrElse spec.LabelColumn < 0 OrElse spec.LabelColumn >= table.Columns.Count Then Return topRow - 2

        Dim chartKind As Charts.ChartType
        ' Any Kind other than the three listed, including Nothing, yields clustered columns.
        Select Case spec.Kind
            Case "line"
                chartKind = Charts.ChartType.LineMarker
            Case "pie"
                chartKind = Charts.ChartType.Pie
            Case "bar"
                chartKind = Charts.ChartType.BarClustered
            Case Else
                chartKind = Charts.ChartType.ColumnClustered
        End Select
        ' A pie shows a single series.
        If chartKind = Charts.ChartType.Pie Then valueColumns = valueColumns.Take(1).ToList()

        Dim chart = sheet.Charts.Add(chartKind)
        Dim labelColumn = at(spec.LabelColumn)
        Dim labels = sheet.Range.FromLTRB(labelColumn, firstDataRow, labelColumn, firstDataRow + points - 1)
        For Each c In valueColumns
            ' Each series takes its name from the header cell, its categories from the label
            ' column and its values from the same rows, all through at, so mirrored sheets chart
            ' the right cells.
            chart.Series.Add(sheet.Range.FromLTRB(at(c), headerRow, at(c), headerRow), labels, sheet.Range.FromLTRB(at(c), firstDataRow, at(c), firstDataRow + points - 1))
        Next

        chart.Title.Visible = True
        chart.Title.SetValue(If(String.IsNullOrWhiteSpace(spec.Title), title, spec.Title))
        ' The legend appears only when there are several series or the chart is a pie.
        chart.Legend.Visible = valueColumns.Count > 1 OrElse chartKind = Charts.ChartType.Pie
        chart.Legend.Position = Charts.LegendPosition.Bottom

        ' The chart spans 22 rows and the full banner width, from column 0 to lastColumn.
        Dim bottomRow = topRow + 22
        CType(chart, FloatingObject).TopLeftCell = sheet(topRow, 0)
        CType(chart, FloatingObject).BottomRightCell = sheet(bottomRow, lastColumn)
        Return bottomRow
    End Function

    ''' <summary>
    ''' Merges the row across columns 0 to lastColumn and writes the text into the first cell, which
    ''' holds the merged range's value; the whole range is centred.
    ''' </summary>
    Private Shared Sub Banner(sheet As Worksheet, row As Integer, lastColumn As Integer, text As String, size As Integer, bold As Boolean, color As Color)
        Dim r = sheet.Range.FromLTRB(0, row, lastColumn, row)
        r.Merge()
        sheet(row, 0).Value = text
        r.Font.Size = size
        r.Font.Bold = bold
        r.Font.Color = color
        r.Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
    End Sub

End Class
