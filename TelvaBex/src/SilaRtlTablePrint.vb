Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Friend NotInheritable Class SilaRtlTablePrint

    Private Const ImageCellHeight As Single = 54.0F
    Friend Const CellPaddingX As Single = 10.0F
    Friend Const CellPaddingY As Single = 6.0F
    Friend Const MinimumColumnWidth As Single = 34.0F
    Friend Const MeasureSlack As Single = 10.0F
    Friend Const PortraitUsableWidth As Single = 784.0F
    Friend Const LandscapeUsableWidth As Single = 1113.0F

    Private Sub New()
    End Sub

    Friend Shared Function FromGridView(ByVal view As GridView) As TableData
        If view Is Nothing Then Throw New ArgumentNullException("view")
        Dim table = New TableData()

        ' Keep only visible columns, in display order; record their kind
        ' (a column is "numeric" when its value needs to stay on one line).
        Dim visibleColumns = TryCast(view.VisibleColumns.Cast(Of GridColumn).OrderBy(Function(c) c.VisibleIndex).ToList(), List(Of GridColumn))
        For Each column In visibleColumns
            ' Remember which column carries the picture so the renderer
            ' draws it as an image rather than printing the raw bytes.
            If String.Equals(column.FieldName, "ItemImage", StringComparison.OrdinalIgnoreCase) Then
                ' Set before the header is added, so it equals this column's index in Headers. If
                ' several columns match, the last one wins.
                table.ImageColumnIndex = table.Headers.Count
            End If
            table.Headers.Add(If(column.GetCaption(), ""))
            Dim columnType = column.ColumnType
            ' Amounts and quantities are measured whole so a number is never split.
            Dim isNumericType = columnType Is GetType(Decimal) OrElse columnType Is GetType(Double) OrElse
                                columnType Is GetType(Single) OrElse columnType Is GetType(Integer) OrElse
                                columnType Is GetType(Long) OrElse columnType Is GetType(Short)
            ' Numeric runs parallel to Headers: one flag per kept column, in the same order.
            table.Numeric.Add(isNumericType OrElse column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric)
        Next

        ' Collect the cell text as the user sees it, skipping group rows.
        For row = 0 To view.DataRowCount - 1
            If view.IsGroupRow(row) Then Continue For
            ' Each row array has exactly one entry per visible column, matching Headers.
            Dim cells = New String(visibleColumns.Count - 1) {}
            For c = 0 To visibleColumns.Count - 1
                If c = table.ImageColumnIndex Then
                    ' Fit the picture to the cell boundaries so the whole
                    ' picture shows proportionately (no cropping, no stretching).
                    Dim fitted = VelratoItemImageThumbnailCache.FitThumbnail(TryCast(view.GetRowCellValue(row, visibleColumns(c)), Byte()), 192)
                    If fitted IsNot Nothing Then
                        ' Keyed by Rows.Count before the Add below, which is the index this row is
                        ' about to get. A row whose picture is Nothing has no entry and prints a
                        ' blank cell.
                        table.RowImages.Add(table.Rows.Count, fitted)
                    End If
                    ' The picture cell carries no text, so width and height measuring ignore it.
                    cells(c) = String.Empty
                Else
                    cells(c) = If(view.GetRowCellDisplayText(row, visibleColumns(c)), "")
                End If
            Next
            table.Rows.Add(cells)
        Next
        Return table
    End Function

    ' True when the text contains Arabic-script characters.
    Friend Shared Function HasArabic(ByVal text As String) As Boolean
        If String.IsNullOrEmpty(text) Then Return False
        For Each ch In text
            ' Only the basic Arabic block U+0600 to U+06FF counts. Letters outside it, such as
            ' presentation forms, are treated as non-Arabic.
            If ch >= ChrW(&H600) AndAlso ch <= ChrW(&H6FF) Then Return True
        Next
        Return False
    End Function

    ' A centered StringFormat for cells (text, header or number).
    ' The RightToLeft flag is added only when the cell contains Arabic script,
    ' so punctuation in Arabic text lands on the correct side while Latin
    ' cells keep their natural direction.
    Friend Shared Function CellFormat(ByVal text As String) As StringFormat
        Dim rtl As System.Drawing.StringFormatFlags = If(HasArabic(text), System.Drawing.StringFormatFlags.DirectionRightToLeft, CType(0, System.Drawing.StringFormatFlags))
        ' The caller owns the returned StringFormat and must dispose it.
        Return New StringFormat(rtl) With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.Word}
    End Function

    ' The widest break-free word in a text: an amount or quantity must
    ' never be split mid-word, so a column is not allowed to squeeze below
    ' its longest token.
    Private Shared Function LongestWord(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        ' Splits on whitespace characters only, and "longest" means most characters, not widest
        ' when drawn. On a tie, the first of the longest words wins.
        Dim words = text.Split(New Char() {" "c, ControlChars.Lf, ControlChars.Cr, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Return words.OrderByDescending(Function(w) w.Length).FirstOrDefault()
    End Function

    ' Each column gets the width its NATURAL text needs (one line, no
    ' wrapping). Measuring with the same cell format the renderer uses
    ' keeps prediction and print identical.
    '
    ' A column whose longest break-free token fits below its natural width
    ' may shrink until that token fits, at the cost of wrapping. A numeric
    ' column measures whole values so that numbers and amounts stay intact.
    Friend Shared Function ComputeWidths(ByVal table As TableData, ByVal cellFont As Font, ByVal headerFont As Font, ByVal usableWidth As Single) As Single()
        Dim count = table.Headers.Count
        Dim natural = New Single(count - 1) {}
        Dim minimum = New Single(count - 1) {}
        Using probe As Bitmap = New Bitmap(1, 1)
            Using g = Graphics.FromImage(probe)
                g.PageUnit = GraphicsUnit.Pixel
                ' The Arabic sample letter makes this a right-to-left format, so every cell is
                ' measured right-to-left whatever its script.
                Using format = CellFormat("ع")
                    For c = 0 To count - 1
                        Dim header = table.Headers(c)
                        Dim need As Single = g.MeasureString(header, headerFont, PointF.Empty, format).Width
                        Dim keep As Single = g.MeasureString(LongestWord(header), headerFont, PointF.Empty, format).Width
                        For r = 0 To table.Rows.Count - 1
                            Dim cells = table.Rows(r)
                            Dim rowFont = If(table.BoldRows.Contains(r), headerFont, cellFont)
                            Dim value = cells(c)
                            If String.IsNullOrEmpty(value) Then Continue For
                            need = Math.Max(need, g.MeasureString(value, rowFont, PointF.Empty, format).Width)
                            ' For a numeric column the whole value is the unbreakable token, so
                            ' its minimum reaches the widest value.
                            keep = Math.Max(keep, g.MeasureString(If(table.Numeric(c), value, LongestWord(value)), rowFont, PointF.Empty, format).Width)
                        Next
                        ' A picture column gets room for the picture.
                        If c = table.ImageColumnIndex Then need = Math.Max(need, ImageCellHeight)
                        ' Padding is added on both sides and the result never drops below 34. For
                        ' example, a text 60 wide gives 80, and a "1" 8 wide gives 28, which is
                        ' raised to 34.
                        natural(c) = Math.Max(MinimumColumnWidth, need + CellPaddingX + CellPaddingX)
                        ' Capped at the natural width, so natural minus minimum is never negative
                        ' in Distribute.
                        minimum(c) = Math.Min(natural(c), Math.Max(MinimumColumnWidth, keep + CellPaddingX + CellPaddingX))
                    Next
                End Using
            End Using
        End Using
        Return Distribute(natural, minimum, usableWidth)
    End Function

    ' Three-step distribution of the natural widths onto the usable width:
    ' when it all fits, the natural widths scale up to fill the page;
    ' if not, shrinking takes from the room above each minimum; and if even
    ' the minimums overflow, the minimums scale down.
    Friend Shared Function Distribute(ByVal natural As Single(), ByVal minimum As Single(), ByVal usableWidth As Single) As Single()
        Dim count = natural.Length
        Dim widths = New Single(count - 1) {}
        If count = 0 Then Return widths
        Dim total As Single = natural.Sum()
        If total <= usableWidth Then
            For c = 0 To count - 1
                ' Example: naturals 100 and 200 on a width of 600 become 200 and 400. The result
                ' always sums to usableWidth.
                widths(c) = natural(c) * usableWidth / total
            Next
            Return widths
        End If
        Dim excess As Single = total - usableWidth
        Dim slack As Single = Enumerable.Range(0, count).Sum(Function(c) natural(c) - minimum(c))
        ' excess is positive on this path, so any slack that covers it is also non-zero and safe
        ' to divide by.
        If slack >= excess AndAlso slack > 0 Then
            For c = 0 To count - 1
                ' Each column gives up excess in proportion to its own room. Example: naturals 300
                ' and 500, minimums 200 and 500, usable 784: excess 16, slack 100, widths 284 and
                ' 500.
                widths(c) = natural(c) - (natural(c) - minimum(c)) * excess / slack
            Next
        Else
            Dim minimumTotal As Single = minimum.Sum()
            For c = 0 To count - 1
                ' Minimums from ComputeWidths are at least 34 each, so minimumTotal is not zero
                ' here.
                widths(c) = minimum(c) * usableWidth / minimumTotal
            Next
        End If
        Return widths
    End Function

    ' The natural, unwrapped width of a table: each column is as wide as
    ' its longest line of text.
    Friend Shared Function NaturalTotal(ByVal table As TableData, ByVal cellFont As Font, ByVal headerFont As Font) As Single
        Dim count = table.Headers.Count
        If count = 0 Then Return 0
        Dim natural = New Single(count - 1) {}
        Using probe As Bitmap = New Bitmap(1, 1)
            Using g = Graphics.FromImage(probe)
                g.PageUnit = GraphicsUnit.Pixel
                Using format = CellFormat("ع")
                    For c = 0 To count - 1
                        Dim need As Single = g.MeasureString(table.Headers(c), headerFont, PointF.Empty, format).Width
                        For r = 0 To table.Rows.Count - 1
                            Dim cells = table.Rows(r)
                            Dim rowFont = If(table.BoldRows.Contains(r), headerFont, cellFont)
                            Dim value = cells(c)
                            If String.IsNullOrEmpty(value) Then Continue For
                            need = Math.Max(need, g.MeasureString(value, rowFont, PointF.Empty, format).Width)
                        Next
                        ' A picture column gets room for the picture.
                        If c = table.ImageColumnIndex Then need = Math.Max(need, ImageCellHeight)
                        natural(c) = Math.Max(MinimumColumnWidth, need + CellPaddingX + CellPaddingX)
                    Next
                End Using
            End Using
        End Using
        Return natural.Sum()
    End Function

    ' Height of a row: a single line of text, grown to fit the tallest
    ' wrapped cell at its column width. The result is rounded up to a
    ' whole unit so descenders are never clipped.
    Friend Shared Function RowHeight(ByVal cells As IList(Of String), ByVal widths As Single(), ByVal font As Font, ByVal numeric As IList(Of Boolean)) As Single
        ' The smallest row is one line of the font plus the vertical padding, even when every cell
        ' is empty.
        Dim height As Single = font.GetHeight() + CellPaddingY
        Using probe As Bitmap = New Bitmap(1, 1)
            Using g = Graphics.FromImage(probe)
                g.PageUnit = GraphicsUnit.Pixel
                For c = 0 To widths.Length - 1
                    Dim text = cells(c)
                    If String.IsNullOrEmpty(text) Then Continue For
                    Using format As StringFormat = CellFormat(text)
                        ' The wrap width is the column minus both paddings, floored at 1. The
                        ' height of 10000 lets the text grow downward without being cut.
                        Dim size As SizeF = g.MeasureString(text, font, New SizeF(Math.Max(1.0F, widths(c) - CellPaddingX - CellPaddingX), 10000.0F), format)
                        height = Math.Max(height, size.Height + CellPaddingY)
                    End Using
                Next
            End Using
        End Using
        ' Example: a measured height of 23.4 becomes 24.
        Return CSng(Math.Ceiling(height))
    End Function

    ' Creates a print link: the column widths are recomputed for the actual
    ' page width, so in landscape the table grows with the page.
    ' titleDrawer (optional) draws a title band above the table header
    ' and returns the band height; the band and header repeat on every page.
    Friend Shared Function CreateLink(ByVal printing As PrintingSystem, ByVal table As TableData, ByVal Optional titleDrawer As Func(Of CreateAreaEventArgs, Single) = Nothing) As Link
        If printing Is Nothing Then Throw New ArgumentNullException("printing")
        ' With no columns there is nothing to lay out, and the width and drawing code expects at
        ' least one column.
        If table Is Nothing OrElse table.Headers.Count = 0 Then Throw New ArgumentException("لا توجد أعمدة للطباعة.", "table")

        Dim cellFont As Font = New Font("Segoe UI", 10.0F, FontStyle.Regular, GraphicsUnit.Point)
        Dim headerFont As Font = New Font("Segoe UI", 10.0F, FontStyle.Bold, GraphicsUnit.Point)
        Dim report As Link = New Link(printing) With {.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4}
        ' Landscape only when the table genuinely needs the extra width, so
        ' short reports stay portrait and wrap instead of landing sideways.
        report.Landscape = NaturalTotal(table, cellFont, headerFont) > 846.72003F
        Dim widths As Single() = Nothing
        Dim usableWidth As Single = 0
        ' The closure is shared by the header and detail handlers. It recomputes only when the
        ' client page width changes.
        Dim cachedWidths As Func(Of CreateAreaEventArgs, Single()) = Function(e)
                                                                         Dim current = e.Graph.ClientPageSize.Width
                                                                         If widths Is Nothing OrElse usableWidth <> current Then
                                                                             widths = ComputeWidths(table, cellFont, headerFont, current)
                                                                             usableWidth = current
                                                                         End If
                                                                         Return widths
                                                                     End Function

        AddHandler report.CreateInnerPageHeaderArea,
            Sub(sender, e)
                Dim columnWidths = cachedWidths(e)
                Dim bandHeight As Single = 0
                If titleDrawer IsNot Nothing Then
                    ' Clamped so a negative band height cannot lift the header above the page
                    ' area.
                    bandHeight = Math.Max(0, titleDrawer(e))
                End If
                ' The header row is measured with the bold header font at the same column widths
                ' as the body.
                Dim headerHeight = RowHeight(table.Headers, columnWidths, headerFont, Enumerable.Repeat(False, table.Headers.Count).ToList())
                DrawRow(e.Graph, table.Headers, columnWidths, bandHeight, headerHeight, headerFont, VelratoPrintPalette.Header, Enumerable.Repeat(False, table.Headers.Count).ToList())
            End Sub

        AddHandler report.CreateDetailArea,
            Sub(sender, e)
                Dim columnWidths = cachedWidths(e)
                Dim top As Single = 0
                For r = 0 To table.Rows.Count - 1
                    Dim cells = table.Rows(r)
                    Dim bold = table.BoldRows.Contains(r)
                    Dim rowFont As Font = If(bold, headerFont, cellFont)
                    Dim height = RowHeight(cells, columnWidths, rowFont, table.Numeric)
                    ' A row with a picture is at least as tall as the picture cell;
                    ' the picture is drawn centered in the cell, not smeared across it.
                    Dim rowPicture As Byte() = Nothing
                    If table.RowImages.TryGetValue(r, rowPicture) Then
                        height = Math.Max(height, ImageCellHeight)
                    End If
                    ' Odd-indexed rows (the second, fourth, and so on) get the zebra color.
                    DrawRow(e.Graph, cells, columnWidths, top, height, rowFont, If(r Mod 2 = 1, VelratoPrintPalette.Zebra, Color.White), table.Numeric, table.ImageColumnIndex, rowPicture)
                    ' Rows are stacked back to back. Where pages break is left to the printing
                    ' system, with bricks that are not separable.
                    top += height
                Next
            End Sub

        ' The Link owns both fonts; dispose them together.
        AddHandler report.Disposed,
            Sub(sender, e)
                cellFont.Dispose()
                headerFont.Dispose()
            End Sub
        Return report
    End Function

    ' One row: hand-drawn cells laid out from right to left. Arabic cells
    ' get a RightToLeft format, so the text keeps its true logical order.
    Private Shared Sub DrawRow(ByVal graph As BrickGraphics, ByVal cells As IList(Of String), ByVal widths As Single(), ByVal top As Single, ByVal height As Single, ByVal font As Font, ByVal back As Color, ByVal numeric As IList(Of Boolean), Optional ByVal imageColumnIndex As Integer = -1, Optional ByVal picture As Byte() = Nothing)
        ' Starts at the right edge and steps left, so column 0 is drawn rightmost. Example: widths
        ' 100 and 200 put column 0 at 200–300 and column 1 at 0–200.
        Dim right As Single = widths.Sum()
        For c = 0 To widths.Length - 1
            right -= widths(c)
            Dim rect = New RectangleF(right, top, widths(c), height)
            ' The graph's current font, colors and border apply to the next brick drawn, so they
            ' are set again for every cell.
            graph.Font = font
            graph.BackColor = back
            graph.BorderColor = VelratoPrintPalette.Rule
            graph.BorderWidth = 1.0F
            If c = imageColumnIndex AndAlso picture IsNot Nothing Then
                Using ms As IO.MemoryStream = New IO.MemoryStream(picture, False)
                    Using sourceImage = System.Drawing.Image.FromStream(ms)
                        ' Copying into a new Bitmap frees the image from the stream, which is
                        ' disposed right after this block.
                        Dim thumbnailBrick = graph.DrawImage(CType(New Bitmap(sourceImage), DXImage), rect, BorderSide.All, back)
                        ' The cache stores the picture already fitted to the
                        ' cell box, so zooming shows the whole picture
                        ' without crop or distortion.
                        thumbnailBrick.SizeMode = ImageSizeMode.ZoomImage
                        thumbnailBrick.ImageAlignment = ImageAlignment.MiddleCenter
                        ' The brick disposes the copied Bitmap, so nothing else may dispose it.
                        thumbnailBrick.DisposeImage = True
                        ' A cell is never cut at a page edge in either direction.
                        thumbnailBrick.SeparableVert = False
                        thumbnailBrick.SeparableHorz = False
                    End Using
                End Using
                Continue For
            End If
            Using format As StringFormat = CellFormat(cells(c))
                graph.StringFormat = New BrickStringFormat(format)
                Dim cellBrick = graph.DrawString(If(cells(c), ""), Color.Black, rect, BorderSide.All)
                ' Gives 5 left and right and 3 top and bottom.
                cellBrick.Padding = New PaddingInfo(CInt(CellPaddingX * 0.5F), CInt(CellPaddingX * 0.5F), CInt(CellPaddingY * 0.5F), CInt(CellPaddingY * 0.5F))
                cellBrick.SeparableVert = False
                cellBrick.SeparableHorz = False
            End Using
        Next
    End Sub

    ' The table as cells of paper — the single source for the layout.
    ' HEADERS stores the column captions; NUMERIC marks the columns whose
    ' values are numbers; ROWS contain the cell texts; BOLDROWS
    ' contain rows that should be bolded.
    Friend NotInheritable Class TableData
        Public ReadOnly Headers As New List(Of String)
        Public ReadOnly Numeric As New List(Of Boolean)
        Public ReadOnly Rows As New List(Of String())
        Public ReadOnly BoldRows As New HashSet(Of Integer)
        ''' <summary>The column bound to the "ItemImage" field (-1 when none):
        ''' every cell there is drawn from RowImages instead of its text.</summary>
        Public ImageColumnIndex As Integer = -1
        ''' <summary>The bytes of each row's picture, keyed by row index.</summary>
        Public ReadOnly RowImages As New Dictionary(Of Integer, Byte())
    End Class
End Class
