Imports DevExpress.Drawing
Imports DevExpress.XtraReports.UI

Partial Public Class Rpt_visit_report_A4

    ''' <summary>
    ''' Every table and text box is placed at x = 0 with this width, so all blocks line up in one
    ''' column.
    ''' </summary>
    Private Const RowWidth As Single = 786
    ''' <summary>
    ''' The height of each table row and each section heading; table heights and the returned y
    ''' positions are multiples of it.
    ''' </summary>
    Private Const RowHeight As Single = 26

    Private Sub BuildVisitDetail()
        ' y is the running top position in the band; each Add helper places its control at y and
        ' returns the new bottom. Traced through: heading 2→30, visit table 30→160, six blocks of
        ' 8+28+56 each reach 712, signature 736→762.
        Dim y As Single = 2

        ' The Arabic and English titles go into one heading row, with no text under them.
        y = AddSection("SectionVisit", "بيانات الزيارة", "Visit", y)
        ' Each inner array is one row of label, value, label, value; "?age" is a report parameter
        ' reference, not a data field.
        y = AddTable("TableVisit", y, New String()() {
            New String() {"اسم المريض", "[SickName]", "رقم الحالة", "[SickNo]"},
            New String() {"تاريخ الميلاد", "FormatString('{0:yyyy-MM-dd}', [BirthDate])", "العمر", "?age"},
            New String() {"الجنس", "[Sex]", "تاريخ الزيارة", "FormatString('{0:yyyy-MM-dd}', [VisitDate])"},
            New String() {"القسم", "[EiadaName]", "الطبيب", "[DocName]"},
            New String() {"رقم الفاتورة", "[FatoraID]", "ملاحظة", "[FatoraNote]"}
        })

        For Each block As String() In New String()() {
            New String() {"SectionComplaint", "الشكوى الرئيسية", "Chief complaint", "[MainComplain]"},
            New String() {"SectionHistory", "التاريخ المرضي", "Patient history", "[PatientHistory]"},
            New String() {"SectionExamination", "الفحص السريري", "Examination", "[Examination]"},
            New String() {"SectionAssessment", "التقييم والتشخيص", "Assessment & diagnosis", "[UltraSound]"},
            New String() {"SectionAdvice", "النصائح والخطة", "Advice & plan", "[Advice]"},
            New String() {"SectionPrescription", "الوصفة", "Prescription", "[Prescription]"}
        }
            ' The 8-unit gap is added to separate a block from the box above it.
            y = AddSection(block(0), block(1), block(2), y + 8)
            ' The text box name comes from the section name, e.g. "SectionComplaint" becomes
            ' "ComplaintText"; 56 is its design height.
            y = AddTextBox(block(0).Replace("Section", "") & "Text", block(3), y, 56)
        Next

        ' The second value is a quoted literal, so the expression prints the dotted line itself as
        ' a place to sign.
        y = AddTable("TableSignature", y + 24, New String()() {
            New String() {"الطبيب", "[DocName]", "التوقيع", "'..............................'"}
        })

        ' With the trace above, Detail is 766 high: the last bottom of 762 plus a 4-unit margin.
        Me.Detail.HeightF = y + 4
    End Sub

    ''' <summary>
    ''' Returns a bottom 2 units below the heading, e.g. a top of 30 gives 30 + 26 + 2 = 58.
    ''' </summary>
    Private Function AddSection(ByVal name As String, _
                                ByVal arabic As String, _
                                ByVal english As String, _
                                ByVal top As Single) As Single
        Dim t As New XRTable()
        ConfigureTable(t, name, top)

        Dim row As New XRTableRow() With {.Name = name & "Row", .HeightF = RowHeight}
        ' Two cells of equal weight split the width in half: the Arabic title is aligned left and
        ' the English one right.
        For Each col In {
            New With {.Text = arabic, .Align = DevExpress.XtraPrinting.TextAlignment.MiddleLeft},
            New With {.Text = english, .Align = DevExpress.XtraPrinting.TextAlignment.MiddleRight}
        }
            row.Cells.Add(New XRTableCell() With {.Text = col.Text, .Weight = 1, _
                .TextAlignment = col.Align, _
                .Font = New DXFont("Segoe UI", 11, DXFontStyle.Bold), _
                .Borders = DevExpress.XtraPrinting.BorderSide.Bottom, _
                .BorderWidth = 1.5, _
                .BorderColor = Color.Black, _
                .Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100)})
        Next

        t.Rows.Add(row)
        ' The height is set again after the row joins the table so it stays at RowHeight.
        row.HeightF = RowHeight

        t.SizeF = New SizeF(RowWidth, RowHeight)
        Me.Detail.Controls.Add(t)
        Return t.TopF + t.HeightF + 2
    End Function

    ''' <summary>
    ''' Every inner array must have at least four items, and only the first four are used. With no
    ''' rows the table height is 0 and top comes back unchanged.
    ''' </summary>
    Private Function AddTable(ByVal name As String, _
                              ByVal top As Single, _
                              ByVal rows As String()()) As Single
        Dim t As New XRTable()
        ConfigureTable(t, name, top)
        t.SizeF = New SizeF(RowWidth, RowHeight * rows.Length)

        For Each r In rows
            t.Rows.Add(BuildRow(r(0), r(1), r(2), r(3)))
        Next

        ' Heights are applied again once the rows belong to the table, then the size is taken from
        ' the real row count, e.g. 5 rows give 130.
        For Each row As XRTableRow In t.Rows
            row.HeightF = RowHeight
        Next
        t.SizeF = New SizeF(RowWidth, RowHeight * t.Rows.Count)

        Me.Detail.Controls.Add(t)
        ' Unlike AddSection, no gap is added, so the next control sits right against the table.
        Return t.TopF + t.HeightF
    End Function

    Private Function AddTextBox(ByVal name As String, _
                                ByVal expression As String, _
                                ByVal top As Single, _
                                ByVal height As Single) As Single
        ' CanGrow lets long text stretch the box when printed, but the returned bottom uses only
        ' the design height.
        Dim label As New XRLabel With {
        .Name = name,
        .Multiline = True,
        .WordWrap = True,
        .CanGrow = True,
        .LocationFloat = New DevExpress.Utils.PointFloat(0, top),
        .SizeF = New SizeF(RowWidth, height),
        .Font = New DXFont("Segoe UI", 10),
        .RightToLeft = DevExpress.XtraReports.UI.RightToLeft.No,
        .TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft,
        .Borders = DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Top Or _
            DevExpress.XtraPrinting.BorderSide.Right Or DevExpress.XtraPrinting.BorderSide.Bottom,
        .BorderColor = Color.Silver,
        .Padding = New DevExpress.XtraPrinting.PaddingInfo(6, 6, 3, 3, 100)
    }
        ' The expression is evaluated in BeforePrint and its result becomes the label's Text.
        label.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", expression))
        Me.Detail.Controls.Add(label)
        Return label.TopF + label.HeightF
    End Function

    ''' <summary>
    ''' Gives the table a one-row size; callers resize it once the rows are known.
    ''' </summary>
    Private Shared Sub ConfigureTable(ByVal table As XRTable, _
                                      ByVal name As String, _
                                      ByVal top As Single)
        table.Name = name
        table.LocationFloat = New DevExpress.Utils.PointFloat(0, top)
        table.SizeF = New SizeF(RowWidth, RowHeight)
        ' Value cells set no font of their own, so they print in this regular 10-point font.
        table.Font = New DXFont("Segoe UI", 10)
    End Sub

    Private Shared Function BuildRow(ByVal label1 As String, _
                                     ByVal value1 As String, _
                                     ByVal label2 As String, _
                                     ByVal value2 As String) As XRTableRow
        Dim row As New XRTableRow With {.HeightF = RowHeight}
        row.Cells.Add(LabelCell(label1))
        row.Cells.Add(ValueCell(value1))
        row.Cells.Add(LabelCell(label2))
        row.Cells.Add(ValueCell(value2))
        Return row
    End Function

    ''' <summary>
    ''' A colon is appended to the label. With a weight of 0.75 out of a row total of 4, the label
    ''' gets 786 × 0.75 / 4 ≈ 147.4 units.
    ''' </summary>
    Private Shared Function LabelCell(ByVal text As String) As XRTableCell
        Dim c As New XRTableCell() With {
            .Text = text & " :",
            .Weight = 0.75,
            .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft,
            .Font = New DXFont("Segoe UI", 10, DXFontStyle.Bold),
            .Borders = DevExpress.XtraPrinting.BorderSide.Bottom,
            .BorderColor = Color.Silver,
            .Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100)
        }
        Return c
    End Function

    ''' <summary>
    ''' With a weight of 1.25 the value cell is about 245.6 units wide. No growing and no wrapping
    ''' keep every row at RowHeight, so the fixed y positions above stay valid and long values are
    ''' clipped.
    ''' </summary>
    Private Shared Function ValueCell(ByVal expression As String) As XRTableCell
        Dim c As New XRTableCell() With {
            .Weight = 1.25,
            .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft,
            .CanGrow = False,
            .WordWrap = False,
            .Borders = DevExpress.XtraPrinting.BorderSide.Bottom,
            .BorderColor = Color.Silver,
            .Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 0, 0, 100)
        }
        c.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", expression))
        Return c
    End Function

End Class
