' Turns a loaded trial-balance snapshot into either a DevExpress report or an Excel workbook. Both
' entry points first call ValidateSnapshot, which ensures the request, rows, groups and totals
' exist and carry every needed column, so later code reads them without further checks.
' CreateReport binds the rows table to RptMezanAlmoraja and shows bands according to the display
' mode. ExportExcel writes the detail rows and the group rows to two sheets through WriteSheet,
' using one column layout. Caption helpers supply the title, the mode name and the scope text
' shared by both outputs.
Imports System.Globalization
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Friend NotInheritable Class VelratoTrialBalanceOutputService
    ''' <summary>
    ''' Order matters: field i is written to sheet column i+2, so each consecutive pair falls under
    ''' one of the three group headers WriteSheet draws. Every field must exist in rows, groups and
    ''' totals.
    ''' </summary>
    Private Shared ReadOnly AmountFields() As String = {"ma1", "da1", "ma", "da", "ma2", "da2"}
    ''' <summary>
    ''' Eight captions, one for each sheet column 0–7; their count drives the column loops in
    ''' WriteSheet.
    ''' </summary>
    Private Shared ReadOnly ColumnCaptions() As String = {
        "رقم الحساب", "اسم الحساب",
        "مدين", "دائن",
        "مدين", "دائن",
        "مدين", "دائن"
    }

    Private Sub New()
    End Sub

    ''' <summary>
    ''' إنشاء تقرير من نسخة محكمة لا تتغير بعد اكتمال التحميل.
    ''' </summary>
    Public Shared Function CreateReport(output As SilaTrialBalanceOutput) As RptMezanAlmoraja
        ValidateSnapshot(output)

        Dim report As New RptMezanAlmoraja()
        Try
            Dim rows As DataTable = output.Rows
            Dim request As SilaTrialBalanceRequest = output.Request

            ' The name is set to match DataMember; this renames the snapshot's own table object.
            rows.TableName = "MyDT"
            report.DataSource = rows
            report.DataMember = "MyDT"
            ' Turning off parameter requests makes the report use the values assigned below
            ' without prompting.
            report.RequestParameters = False
            report.Parameters("Titel").Value = TitleCaption(output) & " - " & ModeCaption(output.Mode)
            report.Parameters("FromDate").Type = GetType(Date)
            report.Parameters("ToDate").Type = GetType(Date)
            report.Parameters("FromDate").Value = request.FromDate.Date
            report.Parameters("ToDate").Value = request.ToDate.Date
            report.Parameters("UserName").Value = If(TelvaBexModule.UserCaption, String.Empty)

            ' Detail mode shows only the detail band, and Grouped shows only the group band and
            ' its header. Combined shows both and uses a darker row color.
            report.mezan_Detail.Visible = (output.Mode <> VelratoTrialBalanceDisplayMode.Grouped)
            report.mezan_group.Visible = (output.Mode <> VelratoTrialBalanceDisplayMode.Detail)
            report.GroupHeaderBand1.Visible = (output.Mode <> VelratoTrialBalanceDisplayMode.Detail)
            report.RowDetails.BackColor = If(output.Mode = VelratoTrialBalanceDisplayMode.Combined,
                                             Color.Gainsboro, Color.WhiteSmoke)

            For Each cell As DevExpress.XtraReports.UI.XRTableCell In {report.Xr_ma1, report.Xr_da1,
                report.Xr_ma, report.Xr_da, report.Xr_ma2, report.Xr_da2, report.Xr_sum_ma1, report.Xr_sum_da1,
                report.Xr_sum_ma, report.Xr_sum_da, report.Xr_sum_ma2, report.Xr_sum_da2,
                report.Xr_sum_sum_ma1, report.Xr_sum_sum_da1, report.Xr_sum_sum_ma, report.Xr_sum_sum_da,
                report.Xr_sum_sum_ma2, report.Xr_sum_sum_da2}
                ' Three decimals, matching the Excel number format.
                cell.TextFormatString = "{0:n3}"
            Next

            report.ApplySnapshotPresentation(ScopeCaption(output))
            Return report
        Catch
            report.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' تصدير الصفحة الرئيسية تفصيلياً، والمجموعات ثانوياً حتى عند طباعة عمود المجموعات فقط.
    ''' </summary>
    Public Shared Sub ExportExcel(output As SilaTrialBalanceOutput, path As String)
        ValidateSnapshot(output)
        If String.IsNullOrWhiteSpace(path) Then
            Throw New ArgumentException("حدد مسار ملف Excel.", NameOf(path))
        End If

        ' The control serves only as a host for the workbook and is disposed after saving.
        Using control As New SpreadsheetControl()
            Dim workbook As IWorkbook = control.Document
            ' Extra default sheets are removed, so the workbook ends up with exactly the two
            ' sheets written.
            While workbook.Worksheets.Count > 1
                workbook.Worksheets.RemoveAt(workbook.Worksheets.Count - 1)
            End While

            Dim detailSheet As Worksheet = workbook.Worksheets(0)
            detailSheet.Name = "تفاصيل الميزان"
            Dim groupSheet As Worksheet = workbook.Worksheets.Add("ملخص المجموعات")

            WriteSheet(detailSheet, output.Rows, output, TitleCaption(output) & " - التفاصيل")
            WriteSheet(groupSheet, output.Groups, output, TitleCaption(output) & " - ملخص المجموعات")
            workbook.Worksheets.ActiveWorksheet = If(output.Mode = VelratoTrialBalanceDisplayMode.Grouped,
                                                     groupSheet, detailSheet)
            workbook.SaveDocument(path, DocumentFormat.Xlsx)
        End Using
    End Sub

    ''' <summary>
    ''' كتابة الميزان في ورقة من اليمين لليسار، مع تجميد صفوف العناوين فوق البيانات خلال التمرير.
    ''' </summary>
    Private Shared Sub WriteSheet(sheet As Worksheet, rows As DataTable, output As SilaTrialBalanceOutput, title As String)
        ' Layout: rows 0–3 hold text, row 4 is blank, rows 5–6 are headers, data starts at row 7,
        ' and the total row follows the data. With 10 rows, data spans 7–16 and the total sits at
        ' 17; with none, lastRow is 6 and the total is at 7.
        Dim lastRow As Integer = 7 + rows.Rows.Count - 1
        Dim totalRow As Integer = 7 + rows.Rows.Count
        Dim request As SilaTrialBalanceRequest = output.Request
        Dim totals As Dictionary(Of String, Decimal) = output.Totals

        ' This range covers every used row of columns 0–7 and later becomes the print range.
        Dim tableRange As CellRange = sheet.Range.FromLTRB(0, 0, 7, totalRow)
        tableRange.Font.Name = "Segoe UI"
        tableRange.Font.Size = 10
        tableRange.Alignment.Vertical = SpreadsheetVerticalAlignment.Center

        sheet.ActiveView.ShowRightToLeft = True
        sheet.ActiveView.ShowGridlines = False
        For columnIndex = 0 To ColumnCaptions.Length - 1
            ' Column 1 (name) gets 46 characters, column 0 (number) 16, and each amount column 21.
            sheet.Columns(columnIndex).WidthInCharacters =
                If(columnIndex = 1, 46, If(columnIndex = 0, 16, 21))
        Next

        WriteMergedText(sheet, 0, title)
        sheet.Range.FromLTRB(0, 0, 7, 0).Font.Size = 17
        sheet.Range.FromLTRB(0, 0, 7, 0).Font.Bold = True
        sheet.Range.FromLTRB(0, 0, 7, 0).Font.Color = Color.FromArgb(31, 70, 80)
        sheet.Rows(0).Height = 34

        ' Convert.ToString turns a missing scope text into an empty string.
        WriteMergedText(sheet, 1, Convert.ToString(output.ScopeText))
        sheet.Rows(1).Height = 40
        Dim period As String =
            "الفترة من " & request.FromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
            " إلى " & request.ToDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) &
            "  |  طريقة العرض: " & ModeCaption(output.Mode)
        WriteMergedText(sheet, 2, period)
        sheet.Rows(2).Height = 27
        Dim summary As String = "عدد الحسابات: " & output.AccountCount.ToString(CultureInfo.InvariantCulture)
        If output.MissingAccountCount > 0 Then
            summary &= "  |  حسابات غير موجودة في الدليل: " &
                output.MissingAccountCount.ToString(CultureInfo.InvariantCulture)
        End If
        ' A partial snapshot notes that the totals cover only the listed accounts.
        If output.IsPartial Then summary &= "  |  الإجماليات تخص الحسابات المعروضة"
        WriteMergedText(sheet, 3, summary)
        sheet.Rows(3).Height = 32

        ' صف العناوين الفرعية ثم صف عناوين المجموعات فوقه.
        For columnIndex = 0 To ColumnCaptions.Length - 1
            sheet(6, columnIndex).Value = ColumnCaptions(columnIndex)
        Next

        sheet(5, 0).Value = "بيانات الحساب"
        sheet.Range.FromLTRB(0, 5, 1, 5).Merge()

        Dim groupCaptions() As String = {"رصيد البداية", "الحركة خلال الفترة", "الرصيد النهائي"}
        For groupIndex = 0 To groupCaptions.Length - 1
            ' Group g covers columns 2+2g and 3+2g: 0 maps to 2–3, 1 to 4–5, and 2 to 6–7.
            Dim firstColumn As Integer = 2 + groupIndex * 2
            sheet(5, firstColumn).Value = groupCaptions(groupIndex)
            sheet.Range.FromLTRB(firstColumn, 5, firstColumn + 1, 5).Merge()
        Next

        Dim headerRange As CellRange = sheet.Range.FromLTRB(0, 5, 7, 6)
        headerRange.FillColor = Color.FromArgb(31, 70, 80)
        headerRange.Font.Color = Color.White
        headerRange.Font.Bold = True
        headerRange.Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
        headerRange.Alignment.WrapText = True
        sheet.Rows(5).Height = 28
        sheet.Rows(6).Height = 26

        For rowIndex = 0 To rows.Rows.Count - 1
            Dim targetRow As Integer = 7 + rowIndex
            Dim row As DataRow = rows.Rows(rowIndex)
            sheet(targetRow, 0).Value = Convert.ToString(row("TreeNum"))
            sheet(targetRow, 1).Value = Convert.ToString(row("TreeName"))
            For fieldIndex = 0 To AmountFields.Length - 1
                sheet(targetRow, fieldIndex + 2).Value =
                    Convert.ToDecimal(row(AmountFields(fieldIndex)))
            Next

            ' Every second data row is shaded to make wide rows easier to follow.
            If rowIndex Mod 2 = 1 Then
                sheet.Range.FromLTRB(0, targetRow, 7, targetRow).FillColor = Color.FromArgb(243, 246, 247)
            End If
        Next

        sheet.Range.FromLTRB(0, totalRow, 1, totalRow).Merge()
        sheet(totalRow, 0).Value = "الإجمالي"
        For fieldIndex = 0 To AmountFields.Length - 1
            ' Totals come from the snapshot rather than from summing here, so both sheets show the
            ' same totals even though their rows differ.
            sheet(totalRow, fieldIndex + 2).Value = totals(AmountFields(fieldIndex))
        Next

        Dim totalRange As CellRange = sheet.Range.FromLTRB(0, totalRow, 7, totalRow)
        totalRange.FillColor = Color.FromArgb(219, 232, 235)
        totalRange.Font.Bold = True
        totalRange.Borders.TopBorder.LineStyle = BorderLineStyle.Thin
        totalRange.Borders.TopBorder.Color = Color.FromArgb(31, 70, 80)
        sheet.Rows(totalRow).Height = 30

        sheet.Range.FromLTRB(2, 7, 7, totalRow).NumberFormat = "#,##0.000"
        sheet.Range.FromLTRB(2, 7, 7, totalRow).Alignment.Horizontal =
            SpreadsheetHorizontalAlignment.Center
        ' This is skipped when there are no rows, because lastRow would then point at the header
        ' row.
        If rows.Rows.Count > 0 Then
            sheet.Range.FromLTRB(1, 7, 1, lastRow).Alignment.WrapText = True
            sheet.Range.FromLTRB(0, 7, 7, lastRow).AutoFitRows()
        End If

        ' Panes are frozen so the headers stay visible while scrolling. The print range and
        ' fit-to-width settings keep all eight columns within one page width.
        sheet.FreezePanes(6, 1)
        sheet.SetPrintRange(tableRange)
        sheet.PrintOptions.FitToPage = True
        sheet.PrintOptions.FitToWidth = 1
    End Sub

    ''' <summary>
    ''' Merges columns 0–7 of one row and writes right-aligned, wrapped text; a Nothing value
    ''' becomes an empty string.
    ''' </summary>
    Private Shared Sub WriteMergedText(sheet As Worksheet, rowIndex As Integer, text As String)
        Dim textRange As CellRange = sheet.Range.FromLTRB(0, rowIndex, 7, rowIndex)
        textRange.Merge()
        textRange.Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
        textRange.Alignment.WrapText = True
        sheet(rowIndex, 0).Value = If(text, String.Empty)
    End Sub

    ''' <summary>
    ''' Adds the account count and load time, plus any partial or missing-account notes, to the
    ''' scope text on separate lines. Trim removes the leading line break when the scope text is
    ''' empty.
    ''' </summary>
    Private Shared Function ScopeCaption(output As SilaTrialBalanceOutput) As String
        Dim text As String = Convert.ToString(output.ScopeText)
        text &= vbCrLf & "عدد الحسابات المشمولة: " & output.AccountCount.ToString(CultureInfo.InvariantCulture) &
            "  |  وقت تحميل البيانات: " & output.LoadedAt.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        If output.IsPartial Then
            text &= vbCrLf & "الإجماليات تخص الحسابات المعروضة؛ نقصها لا يدل وحده على عدم توازن القيود."
        End If
        If output.MissingAccountCount > 0 Then
            text &= vbCrLf & "تنبيه: توجد " & output.MissingAccountCount.ToString(CultureInfo.InvariantCulture) &
                " حسابات غير موجودة في دليل الحسابات، وقد أُبقيت مبالغها ضمن الميزان."
        End If
        Return text.Trim()
    End Function

    Private Shared Function TitleCaption(output As SilaTrialBalanceOutput) As String
        Return If(output.IsPartial, "ميزان مراجعة جزئي", "ميزان المراجعة")
    End Function

    ''' <summary>
    ''' Any value outside the three modes throws, so no output is produced without a mode caption.
    ''' </summary>
    Private Shared Function ModeCaption(mode As VelratoTrialBalanceDisplayMode) As String
        Select Case mode
            Case VelratoTrialBalanceDisplayMode.Detail
                Return "تفصيلي"
            Case VelratoTrialBalanceDisplayMode.Grouped
                Return "تجميعي"
            Case VelratoTrialBalanceDisplayMode.Combined
                Return "تفصيلي وتجميعي"
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(mode))
        End Select
    End Function

    ''' <summary>
    ''' Checks only presence and structure; it does not check values or row counts.
    ''' </summary>
    Private Shared Sub ValidateSnapshot(output As SilaTrialBalanceOutput)
        If output Is Nothing Then Throw New ArgumentNullException(NameOf(output))

        Dim request As SilaTrialBalanceRequest = output.Request
        Dim rows As DataTable = output.Rows
        Dim groups As DataTable = output.Groups
        Dim totals As Dictionary(Of String, Decimal) = output.Totals
        If request Is Nothing OrElse rows Is Nothing OrElse groups Is Nothing OrElse totals Is Nothing Then
            Throw New ArgumentException("لم تكتمل بيانات الميزان.", NameOf(output))
        End If

        For Each table In New DataTable() {rows, groups}
            For Each fieldName In AmountFields
                If Not table.Columns.Contains(fieldName) Then
                    Throw New ArgumentException("حقل مبلغ غير موجود: " & fieldName, NameOf(output))
                End If
            Next
            For Each fieldName In {"TreeNum", "TreeName"}
                If Not table.Columns.Contains(fieldName) Then
                    Throw New ArgumentException("حقل حساب غير موجود: " & fieldName, NameOf(output))
                End If
            Next
        Next

        For Each fieldName In AmountFields
            If Not totals.ContainsKey(fieldName) Then
                Throw New ArgumentException("إجمالي مبلغ غير موجود: " & fieldName, NameOf(output))
            End If
        Next
    End Sub
End Class
