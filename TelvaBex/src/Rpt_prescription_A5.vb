' Builds the A5 prescription layout in code. The report header holds a patient table, a diagnosis
' box, and the medications section with its column header row. The detail band holds one bound
' medication row, and the footer holds the doctor's note and a signature row. Each Build method
' places controls top to bottom by passing a running y position through AddTable, AddSection and
' AddTextBox, which place a control at that top and return where the next may start. RowWidth,
' RowHeight and MedicationWeights are shared so the header and detail columns line up, and all
' values come from expression bindings evaluated at BeforePrint.
Imports DevExpress.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Partial Public Class Rpt_prescription_A5

    ' ── Shared layout constants ───────────────────────────────────────────────

    Private Const RowWidth As Single = 543.0F

    ''' <summary>
    ''' Height of each single row. AddTable multiplies it by the row count, so three patient rows
    ''' give a 72-unit table.
    ''' </summary>
    Private Const RowHeight As Single = 24.0F

    ''' <summary>
    ''' Relative column weights, shared by the header cells and the detail cells by index, so both
    ''' loops need exactly six entries. They sum to 7.0, giving the medication column about 543 ×
    ''' 2.4 / 7 ≈ 186 units.
    ''' </summary>
    Private Shared ReadOnly MedicationWeights As Double() = {2.4, 1.0, 0.9, 1.0, 0.9, 0.8}

    ' ── BuildPrescriptionHeader ───────────────────────────────────────────────

    Private Sub BuildPrescriptionHeader()
        Dim y As Single = 132.0F

        ' Each entry is label, value expression, label, value expression. "?age" is a report
        ' parameter reference in the expression syntax. Starting at 132, the three rows end at
        ' 204.
        y = AddTable(ReportHeader, "TablePatient", y, New String()() _
         {
            New String() {"اسم الحالة", "[SickName]", "التاريخ", "FormatString('{0:yyyy-MM-dd}', [PrescriptionDate])"},
            New String() {"العمر", "?age", "الجنس", "[Sex]"},
            New String() {"القسم", "[EiadaName]", "الطبيب", "[DocName]"}
         })

        ' With the 6-unit gap, the section sits at 210 and returns 236, and the diagnosis box then
        ' spans 236 to 266.
        y = AddSection(ReportHeader, "SectionDiagnosis", "التشخيص", "Diagnosis", y + 6.0F)
        y = AddTextBox(ReportHeader, "DiagnosisText", "[UltraSound]", y, 30.0F)

        ' Placed at 272; AddSection returns 298, which becomes the top of the medication header
        ' row.
        y = AddSection(ReportHeader, "SectionMedications", "الأدوية", "Rx", y + 6.0F)

        ' ── Header row for the medications table ──────────────────────────────
        Dim hTable As New XRTable()
        ConfigureTable(hTable, "TableMedicationHeader", y)

        ' Forces left-to-right column order, matching TableMedications in BuildMedicationLine; if
        ' only one of them changed, headers and values would sit over different columns.
        hTable.RightToLeft = RightToLeft.No

        Dim hRow As New XRTableRow() With {.Name = "TableMedicationHeaderRow", .HeightF = 34}

        Dim headers As String() = {"Medication" & vbCrLf & "الدواء",
                               "Dose" & vbCrLf & "الجرعة",
                               "Route" & vbCrLf & "الطريق",
                               "Frequency" & vbCrLf & "التكرار",
                               "Duration" & vbCrLf & "المدة",
                               "Qty" & vbCrLf & "الكمية"}

        ' Header index i picks the same weight as detail column i, which keeps header and value
        ' widths equal.
        For i As Integer = 0 To headers.Length - 1
            Dim cell As New XRTableCell() With {
            .Text = headers(i),
            .Weight = MedicationWeights(i),
            .Multiline = True,
            .WordWrap = False,
            .TextAlignment = If(i = 0,
            TextAlignment.MiddleLeft,
            TextAlignment.MiddleCenter),
            .Font = New DXFont("Segoe UI", 8.0F, DXFontStyle.Bold),
            .BackColor = Color.FromArgb(242, 242, 242),
            .Borders = BorderSide.Bottom,
            .BorderColor = Color.Gray,
            .Padding = New PaddingInfo(4, 4, 0, 0, 100)
        }
            hRow.Cells.Add(cell)
        Next

        hTable.Rows.Add(hRow)
        hRow.HeightF = 34

        hTable.SizeF = New SizeF(RowWidth, 34)
        ReportHeader.Controls.Add(hTable)
        ' The band ends at the header row's bottom (298 + 34 = 332), so detail rows print directly
        ' under it.
        ReportHeader.HeightF = hTable.TopF + hTable.HeightF
    End Sub

    ' ── BuildMedicationLine ───────────────────────────────────────────────────

    Private Sub BuildMedicationLine()
        TableMedications = New XRTable()
        ' Top 0 within the detail band, which prints this row once per data record.
        ConfigureTable(TableMedications, "TableMedications", 0)

        TableMedications.RightToLeft = RightToLeft.No

        Dim row As New XRTableRow() With {.Name = "TableMedicationsRow", .HeightF = RowHeight}

        ' Expressions in column order; they must stay aligned with the headers and
        ' MedicationWeights by index.
        Dim values As String() =
       {
        "[MedicationName]",
        "[Dose]",
        "[Route]",
        "[Frquency]",
        "[Duration]",
        "Iif(IsNull([PresQuantity]), '', FormatString('{0:0.##}', [PresQuantity]))"
       }

        For i As Integer = 0 To values.Length - 1
            ' Only the medication name cell may grow and wrap. The other cells stay on one line at
            ' RowHeight.
            Dim cell As New XRTableCell() With {
             .Weight = MedicationWeights(i),
            .CanGrow = (i = 0),
            .WordWrap = (i = 0),
            .TextAlignment = If(i = 0,
                                    TextAlignment.MiddleLeft,
                                    TextAlignment.MiddleCenter),
            .Font = New DXFont("Segoe UI",
                                        If(i = 0, 9.5F, 9.0F),
                                        If(i = 0, DXFontStyle.Bold, DXFontStyle.Regular)),
            .Borders = BorderSide.Bottom,
            .BorderColor = Color.Silver,
            .Padding = New PaddingInfo(4, 4, 0, 0, 100)
        }
            cell.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", values(i)))
            row.Cells.Add(cell)
        Next

        TableMedications.Rows.Add(row)
        row.HeightF = RowHeight

        TableMedications.SizeF = New SizeF(RowWidth, RowHeight)
        Detail.Controls.Add(TableMedications)
        ' Designed for one row; a long medication name grows its cell at print time through
        ' CanGrow.
        Detail.HeightF = RowHeight
    End Sub

    ' ── BuildPrescriptionFooter ───────────────────────────────────────────────

    Private Sub BuildPrescriptionFooter()
        ' Starts 10 units into the footer and returns 36; the note box then spans 36 to 66.
        Dim y As Single = AddSection(
        ReportFooter, "SectionDoctorNote", "ملاحظات الطبيب", "Doctor's note", 10.0F)

        y = AddTextBox(ReportFooter, "DoctorNoteText", "[DocNote]", y, 30.0F)

        ' The quoted dots are a string literal in the expression, so they print as-is. The row
        ' spans 80 to 104, and the footer height becomes 108.
        y = AddTable(ReportFooter, "TableSignature", y + 14.0F,
        New String()() _
        {
            New String() {"الطبيب", "[DocName]", "التوقيع", "'......................'"}
        })
        ReportFooter.HeightF = y + 4.0F
    End Sub

    ' ── Private helpers ───────────────────────────────────────────────────────

    ''' <summary>
    ''' Adds an Arabic/English two-cell section header.
    ''' Returns the top position of the next element.
    ''' </summary>
    Private Shared Function AddSection(band As [Band], name As String,
    arabic As String, english As String, top As Single) As Single
        ' Two equal-weight cells, so each takes half the width: Arabic text on the left and
        ' English on the right.
        Dim tbl As New XRTable()
        ConfigureTable(tbl, name, top)

        Dim row As New XRTableRow() With {.Name = name & "Row", .HeightF = RowHeight}

        For Each cell In {
        New With {.Text = arabic, .Align = TextAlignment.MiddleLeft},
        New With {.Text = english, .Align = TextAlignment.MiddleRight}}
            Dim reportCell As New XRTableCell() With {
            .Text = cell.Text,
            .Weight = 1.0,
            .TextAlignment = cell.Align,
            .Font = New DXFont("Segoe UI", 10.0F, DXFontStyle.Bold),
            .Borders = BorderSide.Bottom,
            .BorderWidth = 1.5F,
            .BorderColor = Color.Black,
            .Padding = New PaddingInfo(4, 4, 0, 0, 100)
        }
            row.Cells.Add(reportCell)
        Next

        tbl.Rows.Add(row)
        row.HeightF = RowHeight
        tbl.SizeF = New SizeF(RowWidth, RowHeight)

        band.Controls.Add(tbl)
        ' Adds a 2-unit gap below the section, so a section at 272 returns 298.
        Return tbl.TopF + tbl.HeightF + 2.0F
    End Function

    ''' <summary>
    ''' Adds a key/value table with one row per entry.
    ''' Returns the bottom position of the table.
    ''' </summary>
    Private Shared Function AddTable(band As [Band], name As String,
    top As Single, rows As String()()) As Single
        Dim tbl As New XRTable()
        ConfigureTable(tbl, name, top)
        ' Each entry must have at least four strings, or BuildRow's indexing fails. The size is
        ' recomputed from the real row count after the rows are added.
        tbl.SizeF = New SizeF(RowWidth, RowHeight * rows.Length)

        For Each r In rows
            tbl.Rows.Add(BuildRow(r(0), r(1), r(2), r(3)))
        Next

        For Each row As XRTableRow In tbl.Rows
            row.HeightF = RowHeight
        Next

        tbl.SizeF = New SizeF(RowWidth, RowHeight * tbl.Rows.Count)
        band.Controls.Add(tbl)
        ' Returns the bottom with no gap; callers add their own spacing.
        Return tbl.TopF + tbl.HeightF
    End Function

    ''' <summary>
    ''' Adds a multi-line expression textbox. Returns the bottom position.
    ''' </summary>
    Private Shared Function AddTextBox(band As [Band], name As String,
    expression As String, top As Single, height As Single) As Single
        Dim label As New XRLabel() With {
            .Name = name,
            .Multiline = True,
            .WordWrap = True,
            .CanGrow = True,
            .LocationFloat = New PointFloat(0, top),
            .SizeF = New SizeF(RowWidth, height),
            .Font = New DXFont("Segoe UI", 9.5F),
            .RightToLeft = RightToLeft.No,
            .TextAlignment = TextAlignment.TopLeft,
            .Borders = BorderSide.All,
            .BorderColor = Color.Silver,
            .Padding = New PaddingInfo(6, 6, 3, 3, 100)
        }
        label.ExpressionBindings.Add(
        New ExpressionBinding("BeforePrint", "Text", expression))

        band.Controls.Add(label)
        ' Returns the designed bottom. Any growth from CanGrow at print time is not included in
        ' this value.
        Return label.TopF + label.HeightF
    End Function

    ''' <summary>Applies common layout and font to a XRTable.</summary>
    Private Shared Sub ConfigureTable(table As XRTable, name As String, top As Single)
        table.Name = name
        table.LocationFloat = New PointFloat(0.0F, top)
        ' Default single-row size; AddTable and the Build methods resize afterwards.
        table.SizeF = New SizeF(RowWidth, RowHeight)
        table.Font = New DXFont("Segoe UI", 9.0F)
    End Sub

    ''' <summary>Builds a four-cell row with label1 | value1 | label2 | value2.</summary>
    Private Shared Function BuildRow(label1 As String, value1 As String,
      label2 As String, value2 As String) As XRTableRow
        ' Weights 0.7 + 1.3 twice total 4.0, so labels get about 95 units and values about 176
        ' units of the 543 width.
        Dim row As New XRTableRow() With {.HeightF = RowHeight}
        row.Cells.Add(LabelCell(label1))
        row.Cells.Add(ValueCell(value1))
        row.Cells.Add(LabelCell(label2))
        row.Cells.Add(ValueCell(value2))
        Return row
    End Function

    Private Shared Function LabelCell(text As String) As XRTableCell
        Return New XRTableCell() With {
        .Text = text & " :",
        .Weight = 0.7,
        .TextAlignment = TextAlignment.MiddleLeft,
        .Font = New DXFont("Segoe UI", 9.0F, DXFontStyle.Bold),
        .Borders = BorderSide.Bottom,
        .BorderColor = Color.Silver,
        .Padding = New PaddingInfo(4, 4, 0, 0, 100)
    }
    End Function

    Private Shared Function ValueCell(expression As String) As XRTableCell
        ' No font is set, so the cell uses the table font from ConfigureTable. It stays on one
        ' line, and text that doesn't fit is cut off.
        Dim cell As New XRTableCell() With {
        .Weight = 1.3,
        .TextAlignment = TextAlignment.MiddleLeft,
        .CanGrow = False,
        .WordWrap = False,
        .Borders = BorderSide.Bottom,
        .BorderColor = Color.Silver,
        .Padding = New PaddingInfo(4, 4, 0, 0, 100)
    }
        cell.ExpressionBindings.Add(
        New ExpressionBinding("BeforePrint", "Text", expression))
        Return cell
    End Function

End Class
