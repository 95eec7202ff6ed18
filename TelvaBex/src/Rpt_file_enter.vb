' Builds the detail band of a DevExpress report in code by stacking blocks top to bottom:
' bilingual section headers, four-column label/value tables, a hidden insurance row, a consent
' label, a notes box and dotted diagnosis lines. A running vertical offset is passed through the
' helpers. Each helper takes a top position and returns the bottom edge where the next block
' starts. Values are filled from expression bindings evaluated at BeforePrint. The report's Detail
' band must exist before BuildAdmissionDetail runs.
Imports System.Globalization
Imports DevExpress.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Public Class Rpt_file_enter
    ''' <summary>
    ''' Every table and label spans this full width, and each data table is RowHeight times its row
    ''' count tall.
    ''' </summary>
    Private Const RowWidth As Single = 786.0F
    Private Const RowHeight As Single = 24.0F

    ''' <summary>
    ''' Unlike the other tables, these are kept in fields, so the insurance row, which starts
    ''' hidden, stays reachable after the layout is built.
    ''' </summary>
    Friend WithEvents TableInsurance As XRTable
    Friend WithEvents TableComDetails As XRTableRow

    Private Sub BuildAdmissionDetail()
        ' Example trace: the first section sits at 2 and returns 2+26+2=30. The five-row admission
        ' table is 5×24=120 high, so y becomes 150, and the next section starts at 156 after the
        ' 6-point gap.
        Dim y As Single = 2.0F
        y = AddSection("SectionAdmission", "بيانات الملف", "Admission", y)
        y = AddTable("TableAdmission", y, New String()() {
            New String() {"رقم ملف الدخول", "[EnterNo]", "فتح الملف", "Concat(FormatString('{0:yyyy-MM-dd}', [FileSaveDate]), '  ', [FileSaveTime])"},
            New String() {"تاريخ الدخول", "Concat(FormatString('{0:yyyy-MM-dd}', [EnterDate]), '  ', [EnterTime])", "تاريخ الخروج", "Concat(FormatString('{0:yyyy-MM-dd}', [ExitDate]), '  ', [ExitTime])"},
            New String() {"القسم", "[EiadaName]", "الطبيب", "[DocName]"},
            New String() {"قسم الإيواء", "[AlqesmName]", "الحجرة", "[ItemName]"},
            New String() {"رقم الحجرة", "[RoomNo]", "رقم السرير", "[BedNo]"}
        })

        y = AddSection("SectionPatient", "بيانات المريض", "Patient", y + 6.0F)
        ' "?age" refers to the report parameter named age rather than a data field. The blood
        ' group is followed by a left-to-right mark so a sign such as "+" stays after the letter
        ' among Arabic text.
        y = AddTable("TablePatient", y, New String()() {
            New String() {"اسم الحالة", "[SickName]", "رقم الحالة", "[SickNo]"},
            New String() {"تاريخ الميلاد", "FormatString('{0:yyyy-MM-dd}', [BirthDate])", "العمر", "?age"},
            New String() {"الجنس", "[Sex]", "مكان الإقامة", "[SickPlace]"},
            New String() {"اسم الأم", "[MotherName]", "الهاتف", "[Mobile]"},
            New String() {"الرقم الوطني", "[NatID]", "جهة الإصدار", "'............................'"},
            New String() {"فصيلة الدم", "Concat([BloodGroup], '" & ChrW(&H200E) & "')", "متزوج", "'☐ نعم - YES      ☐ لا - NO'"}
        })


        ' The insurance table is assembled by hand instead of through AddTable so that its row
        ' object can be named and hidden. The layout still advances y by the row's full 24 points.
        TableInsurance = New XRTable()
        TableComDetails = BuildRow("شركة التأمين", "[ComName]", "رقم البطاقة", "[SickComID]")
        TableComDetails.Name = "TableComDetails"
        TableComDetails.Visible = False
        ConfigureTable(TableInsurance, "TableInsurance", y + 6.0F, 1)
        TableInsurance.Rows.Add(TableComDetails)
        FitRows(TableInsurance)

        Detail.Controls.Add(TableInsurance)
        ' No helper returns the bottom here, so it is computed from the table's own position and
        ' height.
        y = TableInsurance.TopF + TableInsurance.HeightF
        ' ---- Guardian & Consent ----
        y = AddSection("SectionGuardian", "الكفيل والموافقة", "Guardian & Consent", y + 6.0F)
        y = AddTable("TableGuardian", y, New String()() {
            New String() {"اسم الكفيل", "[KafilName]", "هاتف الكفيل", "[KafilMobile]"},
            New String() {"صلة القرابة", "'............................'", "التوقيع", "'............................'"}
        })

        ' The label is laid out at its 44-point design height, and the y that follows uses that
        ' height, not any grown print height.
        Dim consentText As New XRLabel() With {
            .Name = "ConsentText",
            .Multiline = True,
            .WordWrap = True,
            .CanGrow = True,
            .LocationFloat = New PointFloat(0.0F, y + 4.0F),
            .SizeF = New SizeF(RowWidth, 44.0F),
            .Font = New DXFont("Segoe UI", 10.0F),
            .TextAlignment = TextAlignment.MiddleLeft,
            .Padding = New PaddingInfo(6, 6, 2, 2, 100.0F)
        }
        ' Only the patient name is bound; the procedure blank stays as literal dots for
        ' handwriting.
        consentText.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text",
            "Concat('أنا الموقع أدناه أوافق على التدخل الجراحي التالي: ........................................................ للمريض: ', [SickName])"))
        Detail.Controls.Add(consentText)
        y = consentText.TopF + consentText.HeightF

        ' ---- Notes ----
        y = AddSection("SectionNotes", "ملاحظات", "Notes", y + 6.0F)
        Dim notesBox As New XRLabel() With {
            .Name = "NotesText",
            .Multiline = True,
            .WordWrap = True,
            .CanGrow = True,
            .LocationFloat = New PointFloat(0.0F, y + 2.0F),
            .SizeF = New SizeF(RowWidth, 40.0F),
            .Font = New DXFont("Segoe UI", 10.0F),
            .TextAlignment = TextAlignment.TopLeft,
            .Borders = BorderSide.All,
            .BorderColor = Color.Silver,
            .Padding = New PaddingInfo(6, 6, 3, 3, 100.0F)
        }
        notesBox.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[Note]"))
        Detail.Controls.Add(notesBox)
        y = notesBox.TopF + notesBox.HeightF

        ' ---- Diagnosis Lines ----
        y = AddSection("SectionDiagnosis", "التشخيص", "Diagnosis", y + 6.0F)
        ' Three empty labels with dotted bottom borders act as writing lines, each 30 points tall,
        ' so this block ends 90 points below the Diagnosis header.
        For i As Integer = 1 To 3
            Dim line As New XRLabel() With {
                .Name = "DiagnosisLine" & i.ToString(CultureInfo.InvariantCulture),
                .Text = ""
            }
            line.LocationFloat = New PointFloat(0.0F, y)
            line.SizeF = New SizeF(RowWidth, 30.0F)
            line.Borders = BorderSide.Bottom
            line.BorderColor = Color.Gray
            line.BorderDashStyle = BorderDashStyle.Dot
            Detail.Controls.Add(line)
            y += 30.0F
        Next
    End Sub
    ''' <summary>
    ''' Produces a one-row header with two equal-weight cells: Arabic text aligned left and English
    ''' aligned right. The row height and table size are set to 26 after ConfigureTable's 24. The
    ''' function returns the bottom plus a 2-point gap.
    ''' </summary>
    Private Function AddSection(name As String, arabic As String, english As String, top As Single) As Single
        Dim table As New XRTable()
        ConfigureTable(table, name, top, 1)
        Dim row As New XRTableRow() With {.Name = name & "Row", .HeightF = 26.0F}
        For Each ph In {New With {.Text = arabic, .Align = TextAlignment.MiddleLeft}, New With {.Text = english, .Align = TextAlignment.MiddleRight}}
            Dim c As New XRTableCell()
            c.Text = ph.Text
            c.Weight = 1.0R
            c.TextAlignment = ph.Align
            c.Font = New DXFont("Segoe UI", 11.0F, DXFontStyle.Bold)
            c.Borders = BorderSide.Bottom
            c.BorderWidth = 1.5F
            c.BorderColor = Color.Black
            c.Padding = New PaddingInfo(4, 4, 0, 0, 100.0F)
            row.Cells.Add(c)
        Next
        table.Rows.Add(row)
        row.HeightF = 26.0F
        table.SizeF = New SizeF(RowWidth, 26.0F)
        Detail.Controls.Add(table)
        Return table.TopF + table.HeightF + 2.0F
    End Function
    ''' <summary>
    ''' Each inner array must hold at least four strings: label, value, label, value. A shorter one
    ''' throws on indexing. An empty rows array gives a zero-height table.
    ''' </summary>
    Private Function AddTable(name As String, top As Single, rows As String()()) As Single
        Dim table As New XRTable()
        ConfigureTable(table, name, top, rows.Length)
        For Each r As String() In rows
            table.Rows.Add(BuildRow(r(0), r(1), r(2), r(3)))
        Next
        FitRows(table)
        Detail.Controls.Add(table)
        Return table.TopF + table.HeightF
    End Function
    ''' <summary>
    ''' Forces every row to RowHeight and recomputes the table height, so six rows give 6×24=144.
    ''' </summary>
    Private Shared Sub FitRows(table As XRTable)
        For Each row As XRTableRow In table.Rows
            row.HeightF = RowHeight
        Next
        table.SizeF = New SizeF(RowWidth, RowHeight * table.Rows.Count)
    End Sub
    ''' <summary>
    ''' Sets the initial size from the expected row count; callers later resize via FitRows or an
    ''' explicit SizeF.
    ''' </summary>
    Private Shared Sub ConfigureTable(table As XRTable, name As String, top As Single, rowCount As Integer)
        table.Name = name
        table.LocationFloat = New PointFloat(0.0F, top)
        table.SizeF = New SizeF(RowWidth, RowHeight * rowCount)
        table.Font = New DXFont("Segoe UI", 10.0F)
    End Sub
    ''' <summary>
    ''' The cell weights 0.75, 1.25, 0.75 and 1.25 sum to 4. Each label cell therefore gets
    ''' 786×0.75/4≈147.4 points and each value cell ≈245.6.
    ''' </summary>
    Private Shared Function BuildRow(label1 As String, value1 As String, label2 As String, value2 As String) As XRTableRow
        Dim row As New XRTableRow() With {.HeightF = RowHeight}
        row.Cells.Add(LabelCell(label1))
        row.Cells.Add(ValueCell(value1))
        row.Cells.Add(LabelCell(label2))
        row.Cells.Add(ValueCell(value2))
        Return row
    End Function
    ''' <summary>
    ''' Appends " :" to every label, so callers pass the bare caption.
    ''' </summary>
    Private Shared Function LabelCell(text As String) As XRTableCell
        Dim cell As New XRTableCell()
        cell.Text = text & " :"
        cell.Weight = 0.75R
        cell.TextAlignment = TextAlignment.MiddleLeft
        cell.Font = New DXFont("Segoe UI", 10.0F, DXFontStyle.Bold)
        cell.Borders = BorderSide.Bottom
        cell.BorderColor = Color.Silver
        cell.Padding = New PaddingInfo(4, 4, 0, 0, 100.0F)
        Return cell
    End Function
    ''' <summary>
    ''' Growth and wrapping are off, so long values stay on one line and the row keeps its fixed
    ''' 24-point height, which the layout math relies on.
    ''' </summary>
    Private Shared Function ValueCell(expression As String) As XRTableCell
        Dim cell As New XRTableCell() With {
            .Weight = 1.25R,
            .TextAlignment = TextAlignment.MiddleLeft,
            .CanGrow = False,
            .WordWrap = False,
            .Borders = BorderSide.Bottom,
            .BorderColor = Color.Silver,
            .Padding = New PaddingInfo(4, 4, 0, 0, 100.0F)
        }
        cell.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", expression))
        Return cell
    End Function

End Class
