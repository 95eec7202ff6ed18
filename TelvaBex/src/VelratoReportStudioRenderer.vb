' Turns a validated report definition and a successful run result into a PDF and an XLSX export,
' plus a JSON copy of the preview stamped with a run id and a definition hash. Render drives the
' flow: it checks access, validates the definition, builds the XtraReport with BuildReport,
' exports it to PDF, fills a workbook with FillWorkbook, then passes everything to delivery
' capture. BuildReport and FillWorkbook read the same run.OutputTable and run.PreviewJson fields
' and filter columns the same way, so the two files show the same data. DisplayCaption and
' TextValue are shared by both, so headings and cell text match across PDF and XLSX.
Imports System.Drawing.Printing
Imports System.Globalization
Imports DevExpress.Drawing.Printing
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraCharts
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq

''' <summary>
''' Holds only shared members and is never instantiated.
''' </summary>
Friend NotInheritable Class VelratoReportStudioRenderer
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Produces a lowercase hex SHA-256 with no dashes (64 characters) of the compact canonical
    ''' JSON. Two definitions that differ only in key order hash the same, e.g. {"b":1,"a":2} and
    ''' {"a":2,"b":1}, while a change in array order changes the hash.
    ''' </summary>
    Friend Shared Function CanonicalHash(definition As JObject) As String
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(
                Canonical(definition).ToString(Newtonsoft.Json.Formatting.None)))).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Rebuilds the token recursively with object keys in ordinal order, so the serialized text
    ''' does not depend on property insertion order.
    ''' </summary>
    Private Shared Function Canonical(token As JToken) As JToken
        If TypeOf token Is JObject Then
            Dim target As New JObject
            ' Ordinal comparison keeps the ordering independent of the current culture, so the
            ' same definition hashes the same on every machine.
            For Each item In CType(token, JObject).Properties().OrderBy(Function(p) p.Name, StringComparer.Ordinal)
                target.Add(item.Name, Canonical(item.Value))
            Next
            Return target
        ElseIf TypeOf token Is JArray Then
            ' Array elements keep their original order; only the objects inside them are
            ' reordered.
            Return New JArray(CType(token, JArray).Select(Function(value) Canonical(value)))
        Else
            ' Leaf values are cloned so the canonical tree shares no nodes with the caller's
            ' definition.
            Return token.DeepClone()
        End If
    End Function

    Friend Shared Function Render(context As VelratoReportStudioContext, definition As JObject, run As VelratoReportRunResult) As VelratoReportStudioRendered
        SilaReportStudioService.Demand(context)
        ' Checked before validation, so a missing or failed run fails first even when the
        ' definition is also invalid.
        If run Is Nothing OrElse Not run.Ok Then Throw New InvalidOperationException("لا توجد نتيجة صالحة للتصدير.")
        Dim validated = SilaReportStudioService.Validate(context, definition)
        ' The hash is taken from the raw definition JObject, not from the validated object. Json
        ' is a deep clone, so the keys added at the end never reach run.PreviewJson.
        Dim output As New VelratoReportStudioRendered With {
            .RunID = Guid.NewGuid(),
            .DefinitionHash = CanonicalHash(definition),
            .Json = CType(run.PreviewJson.DeepClone(), JObject)
        }
        ' The report is disposed once its PDF bytes are copied out of the stream.
        Using report = BuildReport(context, validated, run)
            Using pdf As New IO.MemoryStream
                report.ExportToPdf(pdf)
                output.Pdf = pdf.ToArray()
            End Using
        End Using
        Using book As New Workbook
            Using xlsx As New IO.MemoryStream
                ' The workbook is filled before it is saved; the stream only receives the finished
                ' document.
                FillWorkbook(book, validated, run)
                book.SaveDocument(xlsx, DocumentFormat.Xlsx)
                output.Xlsx = xlsx.ToArray()
            End Using
        End Using
        ' Demand runs again after both exports, so its check is repeated just before the output is
        ' handed to Capture.
        SilaReportStudioService.Demand(context)
        SilaReportStudioDelivery.Capture(context, output)
        ' These keys are set after Capture, so the Json that Capture receives does not contain
        ' them yet.
        output.Json("run_id") = output.RunID.ToString("D")
        output.Json("definition_hash") = output.DefinitionHash
        Return output
    End Function

    ''' <summary>
    ''' Builds the PDF layout: a header with the company name, title and validation status, then a
    ''' column heading table on each page, one detail row per output row, optional totals and chart
    ''' in the report footer, and page numbering.
    ''' </summary>
    Friend Shared Function BuildReport(context As VelratoReportStudioContext,
                                       definition As VelratoReportDefinition,
                                       run As VelratoReportRunResult) As XtraReport
        ' The same suffix rule appears in FillWorkbook; both must change together so PDF and XLSX
        ' titles agree.
        Dim title = If(definition.SourceKind = "query",
                       definition.Title & " (استعلام حر)",
                       If(definition.SourceKind = "analysis",
                          definition.Title & " (تحليل حر)",
                          definition.Title))
        Dim report As New XtraReport With {
            .Name = "VelratoReportStudio",
            .DisplayName = title,
            .Landscape = (definition.Orientation = "landscape"),
            .PaperKind = If(definition.Paper = "A5", DXPaperKind.A5, DXPaperKind.A4),
            .Margins = New Margins(30, 30, 35, 35)
        }
        With report
            .RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
            .RightToLeftLayout = DevExpress.XtraReports.UI.RightToLeftLayout.Yes
            .Font = New System.Drawing.Font("Segoe UI", 9.0F)
        End With
        '' يُرسم بالترتيب المحفوظ، ولا يُطرح سوى الأعمدة الظاهرة.
        Dim columns = definition.Columns.Where(Function(c) c.Visible).ToList()
        If columns.Count = 0 Then Throw New InvalidOperationException("اختر عمودًا ظاهرًا واحدًا على الأقل.")

        ' Every column is typed String and filled through TextValue, so numbers and dates print
        ' exactly as in the workbook.
        Dim data As New System.Data.DataTable("studio_output")
        For Each column In columns
            data.Columns.Add(column.Key, GetType(String))
        Next

        For Each source As System.Data.DataRow In run.OutputTable.Rows
            Dim target = data.NewRow()
            For Each column In columns
                target(column.Key) = TextValue(source(column.Key))
            Next
            data.Rows.Add(target)
        Next
        report.DataSource = data
        report.DataMember = ""
        ' Usable width inside the 30-unit left and right margins; every band control spans it. For
        ' example, PageWidth 827 gives 767.
        Dim pageWidth = report.PageWidth - report.Margins.Left - report.Margins.Right

        '' اسم الشركة من لقطة البرنامج (context.ProgramSnapshot) إن وُجد العمود.
        Dim company = "أفق"
        ' Without that column the default company text stays in the header.
        If context.ProgramSnapshot IsNot Nothing AndAlso
           context.ProgramSnapshot.Columns.Contains("Titel") Then
            company = Convert.ToString(context.ProgramSnapshot.Rows(0)("Titel"), CultureInfo.InvariantCulture)
        End If
        Dim reportHeader As New ReportHeaderBand With {.HeightF = 90.0F}
        reportHeader.Controls.Add(New XRLabel With {
            .Name = "StudioCompany",
            .Text = company,
            .WidthF = pageWidth,
            .HeightF = 25.0F,
            .Font = New System.Drawing.Font("Segoe UI", 14.0F, System.Drawing.FontStyle.Bold)
        })
        reportHeader.Controls.Add(New XRLabel With {
            .Name = "StudioTitle",
            .Text = title,
            .TopF = 28.0F, .WidthF = pageWidth, .HeightF = 25.0F,
            .Font = New System.Drawing.Font("Segoe UI", 12.0F, System.Drawing.FontStyle.Bold)
        })
        ' Any state other than "verified" lists the validation messages; a verified run may append
        ' the financial scope on a second line.
        Dim status = CStr(run.PreviewJson("preview")("validation")("state"))
        Dim statusText = If(status <> "verified",
                             "نتيجة تحتاج مراجعة: " & String.Join("، ", CType(run.PreviewJson("preview")("validation")("messages"), JArray).Select(Function(v) CStr(v))),
                             "اجتاز فحوص البنية والحساب")
        Dim provenance = TryCast(run.PreviewJson("preview")("provenance"), JObject)
        If status = "verified" AndAlso provenance IsNot Nothing AndAlso provenance("financial_scope") IsNot Nothing Then
            statusText &= Environment.NewLine & CStr(provenance("financial_scope"))
        End If
        reportHeader.Controls.Add(New XRLabel With {
            .Name = "StudioStatus",
            .Text = statusText & " | " & CStr(run.PreviewJson("preview")("generated_at")),
            .TopF = 56.0F, .WidthF = pageWidth, .HeightF = 30.0F, .CanGrow = True
        })
        report.Bands.Add(reportHeader)

        '' ترويسة الأعمدة تتكرر مع كل صفحة.
        Dim pageHeader As New PageHeaderBand With {.HeightF = 42.0F}
        ' Each cell has Weight 1.0, so the columns share the table width equally in both heading
        ' and detail tables.
        Dim headingTable As New XRTable With {
            .Name = "StudioHeading",
            .WidthF = pageWidth, .HeightF = 42.0F,
            .BackColor = System.Drawing.Color.FromArgb(31, 70, 80),
            .ForeColor = System.Drawing.Color.White
        }
        Dim headingRow As New XRTableRow
        For Each column In columns
            headingRow.Cells.Add(New XRTableCell With {
                .Text = DisplayCaption(column, run),
                .Weight = 1.0R,
                .Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 5, 5, 100.0F),
                .CanGrow = True, .CanShrink = False,
                .Multiline = True, .WordWrap = True,
                .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight,
                .Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right,
                .BorderColor = System.Drawing.Color.FromArgb(90, 120, 128)
            })
        Next
        headingTable.Rows.Add(headingRow)
        pageHeader.Controls.Add(headingTable)
        report.Bands.Add(pageHeader)

        Dim detail As New DetailBand With {.HeightF = 24.0F}
        Dim detailTable As New XRTable With {
            .WidthF = pageWidth, .HeightF = 24.0F,
            .Borders = DevExpress.XtraPrinting.BorderSide.Bottom, .BorderColor = System.Drawing.Color.Gainsboro
        }
        Dim detailRow As New XRTableRow
        For Each column In columns
            Dim cell As New XRTableCell With {
                .Name = "StudioField_" & column.Key,
                .Weight = 1.0R,
                .CanGrow = True, .WordWrap = True,
                .Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 3, 3, 100.0F)
            }
            ' Binds each detail cell to the string column of the same key in the data table built
            ' above.
            cell.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[" & column.Key & "]"))
            detailRow.Cells.Add(cell)
        Next
        detailTable.Rows.Add(detailRow)
        detail.Controls.Add(detailTable)
        report.Bands.Add(detail)

        ' Totals come from preview totals, not from summing rows; a missing or null total prints
        ' as an empty cell.
        If definition.ShowTotals Then
            Dim totals As New ReportFooterBand With {.HeightF = 30.0F}
            Dim totalTable As New XRTable With {.WidthF = pageWidth, .HeightF = 28.0F,
                                                .BackColor = System.Drawing.Color.FromArgb(219, 232, 235)}
            Dim total As New XRTableRow
            Dim totalsJson = CType(run.PreviewJson("preview")("totals"), JObject)
            For Each column In columns
                Dim value = totalsJson(column.Key)
                total.Cells.Add(New XRTableCell With {
                    .Text = If(value Is Nothing OrElse value.Type = JTokenType.Null, "", CStr(value)),
                    .Weight = 1.0R
                })
            Next
            totalTable.Rows.Add(total)
            totals.Controls.Add(totalTable)
            report.Bands.Add(totals)
        End If

        '' المخطط يُرسم في تذييل التقرير مع المجاميع إن وُجدت، ويستهلك أول 200 صف
        '' من النتيجة.
        If definition.ChartType IsNot Nothing Then
            ' A footer created for totals is reused; otherwise a new one is added only for the
            ' chart.
            Dim footer = report.Bands.OfType(Of ReportFooterBand)().FirstOrDefault()
            If footer Is Nothing Then
                footer = New ReportFooterBand
                report.Bands.Add(footer)
            End If
            ' The chart sits 10 units below the footer's current height. With totals (30) it
            ' starts at 40.
            Dim chart As New XRChart With {
                .Name = "StudioChart",
                .TopF = footer.HeightF + 10.0F,
                .WidthF = pageWidth, .HeightF = 260.0F
            }
            ' Any chart type other than "pie" or "line" draws as bars.
            Dim chartViewType = If(definition.ChartType = "pie", ViewType.Pie,
                                   If(definition.ChartType = "line", ViewType.Line, ViewType.Bar))
            ' Each value key becomes one series named by its display caption.
            For Each valueKey In definition.ChartValueKeys
                Dim valueColumn = columns.FirstOrDefault(Function(c) c.Key = valueKey)
                ' A value key must be a visible column and must also exist in the output table, or
                ' the whole render throws.
                If valueColumn Is Nothing OrElse Not run.OutputTable.Columns.Contains(valueKey) Then
                    Throw New ArgumentException("المخطط يحتاج أعمدة قيم ظاهرة.")
                End If
                Dim series As New Series(DisplayCaption(valueColumn, run), chartViewType)
                ' Rows with a null value are skipped but still count toward the 200, so a series
                ' can have fewer points. The category text goes through TextValue.
                For Each row In run.OutputTable.AsEnumerable().Take(200)
                    If Not IsDBNull(row(valueKey)) Then
                        series.Points.Add(New SeriesPoint(TextValue(row(definition.ChartCategoryKey)),
                                                          Convert.ToDouble(row(valueKey), CultureInfo.InvariantCulture)))
                    End If
                Next
                chart.Series.Add(series)
            Next
            footer.Controls.Add(chart)
            ' The count shown is min(200, row count), the number of rows read, not the number of
            ' points drawn.
            footer.Controls.Add(New XRLabel With {
                .Text = "المخطط: أول " & Math.Min(200, run.OutputTable.Rows.Count).ToString(
                    CultureInfo.InvariantCulture) & " صف من نتيجة التقرير، وفق ترتيب العرض.",
                .TopF = chart.TopF + chart.HeightF, .WidthF = pageWidth, .HeightF = 24.0F
            })
            ' Grows the footer to fit chart plus note. With totals: 40 + 260 + 28 = 328.
            footer.HeightF = chart.TopF + chart.HeightF + 28.0F
        End If

        ' Prints "page X of Y" across the full usable width.
        Dim pageFooter As New PageFooterBand With {.HeightF = 25.0F}
        pageFooter.Controls.Add(New XRPageInfo With {
            .PageInfo = DevExpress.XtraPrinting.PageInfo.NumberOfTotal,
            .WidthF = pageWidth, .HeightF = 22.0F
        })
        report.Bands.Add(pageFooter)

        Return report
    End Function

    Private Shared Sub FillWorkbook(book As Workbook, definition As VelratoReportDefinition, run As VelratoReportRunResult)
        ' Sheet layout: title in row 0, generation time in row 1, completeness and validation in
        ' row 2, captions in row 3, data from row 4.
        Dim dashboard = book.Worksheets(0)
        dashboard.Name = "التقرير"
        dashboard.ActiveView.ShowRightToLeft = True
        Dim exportColumns = definition.Columns.Where(Function(column) column.Visible).ToList()
        If exportColumns.Count = 0 Then Throw New InvalidOperationException("لا توجد أعمدة ظاهرة.")
        Dim reportTitle = If(definition.SourceKind = "query",
                             definition.Title & " (استعلام حر)",
                             If(definition.SourceKind = "analysis",
                                definition.Title & " (تحليل حر)",
                                definition.Title))
        dashboard(0, 0).Value = reportTitle
        dashboard(1, 0).Value = CStr(run.PreviewJson("preview")("generated_at"))
        ' The completeness text is chosen by the preview "complete" flag, and the validation part
        ' by the state field.
        dashboard(2, 0).Value = If(CBool(run.PreviewJson("preview")("complete")), "المصدر كامل", "المصدر غير مكتمل — المجاميع محجوبة") &
                                " | " & If(CStr(run.PreviewJson("preview")("validation")("state")) = "verified", "اجتاز فحوص البنية والحساب", "يحتاج مراجعة")
        Dim metadata = book.Worksheets.Add("بيانات التقرير")
        metadata.ActiveView.ShowRightToLeft = True
        ' keys and values are parallel arrays of eight entries each; the loop below pairs them by
        ' index, so they must stay the same length and order.
        Dim keys = New String() {"العنوان", "تاريخ التشغيل", "عدد الصفوف", "اكتمال المصدر", "حالة التحقق",
                                 "ملاحظات التحقق", "مصدر البيانات والمرشحات", "ملاحظة الدقة"}
        Dim values = New String() {reportTitle, CStr(run.PreviewJson("preview")("generated_at")),
                                   CStr(run.PreviewJson("preview")("row_count")),
                                   CStr(run.PreviewJson("preview")("complete")),
                                   CStr(run.PreviewJson("preview")("validation")("state")),
                                   String.Join("، ", CType(run.PreviewJson("preview")("validation")("messages"), JArray).Select(Function(value) CStr(value))),
                                   If(run.PreviewJson("preview")("provenance") Is Nothing, "", run.PreviewJson("preview")("provenance").ToString(Newtonsoft.Json.Formatting.None)),
                                   "القيم محفوظة كنصوص دقيقة لتفادي تقريب Excel للأرقام الطويلة. الحسابات المعتمدة أُنجزت في محرك أفق."}
        For index = 0 To keys.Length - 1
            metadata(index, 0).Value = keys(index)
            metadata(index, 1).Value = values(index)
        Next
        ' Autofits only the two used columns of the metadata sheet.
        metadata.Range.FromLTRB(0, 0, 1, keys.Length - 1).AutoFitColumns()

        For index = 0 To exportColumns.Count - 1
            dashboard(3, index).Value = DisplayCaption(exportColumns(index), run)
        Next
        ' Every cell is written as text through TextValue, as the metadata note states.
        For rowIndex = 0 To run.OutputTable.Rows.Count - 1
            For columnIndex = 0 To exportColumns.Count - 1
                dashboard(rowIndex + 4, columnIndex).Value = TextValue(run.OutputTable.Rows(rowIndex)(exportColumns(columnIndex).Key))
            Next
        Next
        ' Totals go one row below a blank row. With 10 data rows, data fills rows 4 to 13, row 14
        ' stays empty, and totals land in row 15.
        If definition.ShowTotals Then
            Dim totals = CType(run.PreviewJson("preview")("totals"), JObject)
            For columnIndex = 0 To exportColumns.Count - 1
                Dim total = totals(exportColumns(columnIndex).Key)
                If total IsNot Nothing AndAlso total.Type <> JTokenType.Null Then
                    dashboard(run.OutputTable.Rows.Count + 5, columnIndex).Value = CStr(total)
                End If
            Next
        End If
        ' Covers up to the totals row (row count + 5), even when no totals are written.
        Dim usedRange = dashboard.Range.FromLTRB(0, 0, exportColumns.Count - 1, run.OutputTable.Rows.Count + 5)
        usedRange.Font.Name = "Segoe UI"
        usedRange.Font.Size = 10.0
        usedRange.AutoFitColumns()
        ' Styles only the caption row, row 3.
        dashboard.Range.FromLTRB(0, 3, exportColumns.Count - 1, 3).Font.Bold = True
        dashboard.Range.FromLTRB(0, 3, exportColumns.Count - 1, 3).FillColor =
            System.Drawing.Color.FromArgb(219, 232, 235)
        dashboard.SetPrintRange(usedRange)
        dashboard.PrintOptions.FitToPage = True
        ' FitToHeight 0 puts no limit on page count vertically, so the print scales only to one
        ' page wide.
        dashboard.PrintOptions.FitToWidth = 1
        dashboard.PrintOptions.FitToHeight = 0
    End Sub

    ''' <summary>
    ''' Caption priority: the definition's caption, then a non-blank caption for the same key in the
    ''' preview columns, then the key itself.
    ''' </summary>
    Private Shared Function DisplayCaption(column As SilaReportColumn, run As VelratoReportRunResult) As String
        If Not String.IsNullOrWhiteSpace(column.Caption) Then Return column.Caption
        Dim columns = TryCast(run.PreviewJson("preview")("columns"), JArray)
        If columns IsNot Nothing Then
            Dim item = columns.OfType(Of JObject)().FirstOrDefault(Function(entry) CStr(entry("key")) = column.Key)
            If item IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CStr(item("caption"))) Then Return CStr(item("caption"))
        End If
        Return column.Key
    End Function

    ''' <summary>
    ''' Null and DBNull become an empty string. Other values use invariant culture, so output does
    ''' not vary by locale.
    ''' </summary>
    Private Shared Function TextValue(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        ' G29 keeps every significant digit and drops trailing zeros, e.g. 12.50 gives "12.5".
        If TypeOf value Is Decimal Then Return CType(value, Decimal).ToString("G29", CultureInfo.InvariantCulture)
        ' Only the date part is kept; any time of day is dropped.
        If TypeOf value Is DateTime Then Return CType(value, DateTime).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function
End Class
