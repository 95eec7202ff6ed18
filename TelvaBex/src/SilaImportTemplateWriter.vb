' Builds a blank Excel import template from an import profile and saves it as xlsx. Write drops
' columns whose optional group is in the hidden set, then lays out one styled header row above a
' fixed block of prepared data rows on a single right-to-left sheet. NumberFormatOf supplies each
' column's cell format below the header. SheetName turns the profile title into a usable sheet
' name. The workbook belongs to a SpreadsheetControl that is disposed once the file is saved.
Imports System.Drawing
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Public NotInheritable Class SilaImportTemplateWriter

    Public Const FontName As String = "Segoe UI"
    Public Const FontSize As Double = 11
    ''' <summary>
    ''' Row indexes 1 through 200 are formatted as data rows, so the sheet has 201 styled rows
    ''' including the header.
    ''' </summary>
    Public Const PreparedRows As Integer = 200

    Private Shared ReadOnly HeaderFill As Color = Color.FromArgb(23, 55, 94)
    Private Shared ReadOnly HeaderAccent As Color = Color.FromArgb(0, 158, 206)
    Private Shared ReadOnly GridLine As Color = Color.FromArgb(208, 215, 224)
    Private Shared ReadOnly BandFill As Color = Color.FromArgb(246, 249, 252)

    Private Sub New()
    End Sub

    Public Shared Sub Write(profile As SilaImportProfile, path As String,
                            Optional hiddenGroups As ICollection(Of String) = Nothing)
        If profile Is Nothing Then Throw New ArgumentNullException(NameOf(profile))
        If String.IsNullOrWhiteSpace(path) Then Throw New ArgumentException("حدد مسار ملف Excel.", NameOf(path))

        Dim columns As New List(Of VelratoImportColumnDefinition)
        For Each column In profile.VisibleColumns()
            Dim group = (If(column.OptionalGroup, "")).Trim()
            ' A column is kept when its trimmed group is blank, when no hidden set is passed, or
            ' when its group is not in the set; matching follows the collection's own Contains.
            If group = "" OrElse hiddenGroups Is Nothing OrElse Not hiddenGroups.Contains(group) Then
                columns.Add(column)
            End If
        Next
        If columns.Count = 0 Then Throw New InvalidOperationException("لا توجد أعمدة لهذا المستند.")

        Using spreadsheet As New SpreadsheetControl()
            Dim workbook As IWorkbook = spreadsheet.Document
            ' Point units make the row heights set below (32 and 21) points.
            CType(workbook, ISpreadsheetComponent).Unit = DevExpress.Office.DocumentUnit.Point
            CType(workbook.Styles.DefaultStyle, Formatting).Font.Name = FontName
            CType(workbook.Styles.DefaultStyle, Formatting).Font.Size = FontSize

            ' Only the first worksheet is kept and styled.
            While workbook.Worksheets.Count > 1
                workbook.Worksheets.RemoveAt(workbook.Worksheets.Count - 1)
            End While

            Dim sheet As Worksheet = workbook.Worksheets(0)
            sheet.Name = SheetName(profile.Title)
            sheet.ActiveView.ShowRightToLeft = True

            Dim lastColumn = columns.Count - 1
            Dim lastRow = PreparedRows

            Dim dataRange As CellRange = sheet.Range.FromLTRB(0, 0, lastColumn, lastRow)
            CType(dataRange, Formatting).Font.Name = FontName
            CType(dataRange, Formatting).Font.Size = FontSize
            CType(dataRange, Formatting).Alignment.Vertical = SpreadsheetVerticalAlignment.Center

            For index = 0 To lastColumn
                Dim definition As VelratoImportColumnDefinition = columns(index)
                Dim headerText = definition.Caption & If(definition.Required, " *", "")
                CType(sheet(0, index), CellRange).Value = headerText
                ' Example: caption "Amount" plus " *" is 8 characters, giving 8*1.35+4 = 14.8; a
                ' configured Width of 140 gives 20; the larger, 20, lies within the 14 to 48 clamp
                ' and is used.
                Dim captionWidth = headerText.Length * 1.35 + 4
                ' A zero or negative configured Width is ignored, so the caption decides.
                Dim configuredWidth = If(definition.Width > 0, definition.Width / 7.0, 0.0)
                sheet.Columns(index).WidthInCharacters = Math.Min(48, Math.Max(14, Math.Max(captionWidth, configuredWidth)))

                ' Formats start at row 1, so the header row keeps text formatting.
                Dim cells As CellRange = sheet.Range.FromLTRB(index, 1, index, lastRow)
                CType(cells, Formatting).NumberFormat = NumberFormatOf(definition.ColumnType)
                If definition.ColumnType <> SilaImportColumnType.Text Then
                    CType(cells, Formatting).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
                End If
            Next

            Dim header As CellRange = sheet.Range.FromLTRB(0, 0, lastColumn, 0)
            header.FillColor = HeaderFill
            CType(header, Formatting).Font.Color = Color.White
            CType(header, Formatting).Font.Bold = True
            CType(header, Formatting).Font.Size = 12
            CType(header, Formatting).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
            CType(header, Formatting).Alignment.WrapText = True
            ' The header's thin borders match its fill, and then the bottom edge is overridden
            ' with a thick accent line.
            CType(header, Formatting).Borders.SetAllBorders(HeaderFill, BorderLineStyle.Thin)
            CType(header, Formatting).Borders.BottomBorder.LineStyle = BorderLineStyle.Thick
            CType(header, Formatting).Borders.BottomBorder.Color = HeaderAccent
            sheet.Rows(0).Height = 32

            For row = 1 To lastRow
                sheet.Rows(row).Height = 21
            Next

            Dim gridRange As CellRange = sheet.Range.FromLTRB(0, 1, lastColumn, lastRow)
            CType(gridRange, Formatting).Borders.SetAllBorders(GridLine, BorderLineStyle.Thin)
            ' Banding fills even row indexes from 2, which are the second, fourth and later data
            ' rows.
            For row = 2 To lastRow Step 2
                sheet.Range.FromLTRB(0, row, lastColumn, row).FillColor = BandFill
            Next

            ' Index 0 freezes only the header row.
            sheet.FreezeRows(0)
            ' The filter covers the header and all prepared rows, so the header row carries the
            ' dropdowns.
            sheet.AutoFilter.Apply(sheet.Range.FromLTRB(0, 0, lastColumn, lastRow))
            sheet.SelectedCell = sheet(1, 0)
            CType(workbook, ISpreadsheetComponent).SaveDocument(path, DocumentFormat.Xlsx)
        End Using
    End Sub

    Public Shared Function NumberFormatOf(type As SilaImportColumnType) As String
        Select Case type
            Case SilaImportColumnType.Decimal : Return "#,##0.000"
            Case SilaImportColumnType.Integer : Return "0"
            Case SilaImportColumnType.Date : Return "dd/mm/yyyy"
            ' Text and any unlisted type use "@", so entries stay exactly as typed.
            Case Else : Return "@"
        End Select
    End Function

    Private Shared Function SheetName(title As String) As String
        Dim name = (If(title, "")).Trim()
        ' These characters cannot appear in Excel sheet names; each becomes a space, so
        ' "Sales/Returns" becomes "Sales Returns".
        For Each invalid In {"\"c, "/"c, "?"c, "*"c, "["c, "]"c, ":"c}
            name = name.Replace(invalid, " "c)
        Next
        name = name.Trim()
        If name = "" Then name = "البيانات"
        ' The 31-character limit is applied after replacement, and trimming after the cut can
        ' shorten the name further.
        If name.Length > 31 Then name = name.Substring(0, 31).Trim()
        Return name
    End Function

End Class
