' Applies archive page edits to images and PDFs, using marks whose points are fractions (0 to 1)
' of the page's width and height. Render crops a raster, adjusts brightness and contrast, draws
' each mark through DrawMark and then rotates; SaveImages calls Render once per frame to write a
' PNG or a multi-page TIFF. SavePdf turns the same marks into PDF annotations and uses PdfPosition
' to place points on each page's crop box. Both paths get shapes from MarkPoints, so a mark has
' the same outline in pixels and in annotations.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports DevExpress.Pdf

Public NotInheritable Class SilaArchiveDrawing
    ''' <summary>
    ''' The class has only shared members, and the private constructor stops it from being
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Render(source As Image, page As SilaArchivePageEdits) As Bitmap
        ' The crop is stored as fractions and is converted to pixels, then clipped to the image.
        ' For example, a 1000x800 source with crop (0.1, 0.2, 0.5, 0.5) gives (100, 160, 500,
        ' 400). Width and height are at least one pixel, so an empty intersection comes only from
        ' an origin outside the image.
        Dim crop = Rectangle.Intersect(New Rectangle(0, 0, source.Width, source.Height), New Rectangle(
            CInt(page.Crop.X * source.Width),
            CInt(page.Crop.Y * source.Height),
            Math.Max(1, CInt(page.Crop.Width * source.Width)),
            Math.Max(1, CInt(page.Crop.Height * source.Height))))

        If crop.Width = 0 OrElse crop.Height = 0 Then Throw New ArgumentException("منطقة القص خارج الصورة.")

        Dim result = New Bitmap(crop.Width, crop.Height, PixelFormat.Format32bppArgb)
        Using g = Graphics.FromImage(result)
            Using attributes = New ImageAttributes()
                Dim gain As Single = page.Contrast
                ' Gain scales each channel and the bias keeps mid-grey fixed before brightness is
                ' added. With contrast 1.2 and brightness 0, bias is -0.1, so 0.5 maps to
                ' 0.5*1.2-0.1 = 0.5, while 0.8 maps to 0.86.
                Dim bias As Single = page.Brightness + (1.0F - gain) / 2.0F
                Dim matrix As New ColorMatrix(New Single()() {
                    New Single() {gain, 0, 0, 0, 0},
                    New Single() {0, gain, 0, 0, 0},
                    New Single() {0, 0, gain, 0, 0},
                    New Single() {0, 0, 0, 1, 0},
                    New Single() {bias, bias, bias, 0, 1}})
                attributes.SetColorMatrix(matrix)
                ' The color matrix is applied only to this DrawImage call, so marks drawn
                ' afterwards keep their exact colors.
                g.DrawImage(source, New Rectangle(0, 0, crop.Width, crop.Height), crop.X, crop.Y, crop.Width, crop.Height, GraphicsUnit.Pixel, attributes)

                ' Marks are scaled against the full source size, so shifting by the crop origin
                ' places them correctly on the cropped bitmap.
                g.TranslateTransform(-crop.X, -crop.Y)
                g.SmoothingMode = SmoothingMode.AntiAlias
                For Each mark As SilaArchiveMark In page.Marks
                    DrawMark(g, mark, source.Size)
                Next
            End Using
        End Using

        ' Rotation counts clockwise quarter turns: values 1 to 3 match the RotateFlipType
        ' rotations with no flip, and 4 wraps to none.
        If page.Rotation <> 0 Then result.RotateFlip(CType((page.Rotation Mod 4), RotateFlipType))
        Return result
    End Function

    ''' <summary>
    ''' Shapes are built from the first and last points as opposite corners, in the same fractional
    ''' units. Marks with fewer than two points, and unknown kinds, keep their points as drawn.
    ''' </summary>
    Public Shared Function MarkPoints(mark As SilaArchiveMark) As PointF()
        If mark.Points.Count < 2 Then Return mark.Points.ToArray()

        Dim low As PointF = mark.Points(0)
        Dim high As PointF = mark.Points.Last()
        Dim x As Single = Math.Min(low.X, high.X)
        Dim y As Single = Math.Min(low.Y, high.Y)
        Dim width As Single = Math.Abs(low.X - high.X)
        Dim height As Single = Math.Abs(low.Y - high.Y)
        Select Case mark.Kind
            Case "Rectangle", "Highlight"
                Return {New PointF(x, y), New PointF(x + width, y), New PointF(x + width, y + height), New PointF(x, y + height), New PointF(x, y)}
            Case "Ellipse"
                ' The ellipse uses 49 points at steps of pi/24, which makes 48 segments. The last
                ' point equals the first, so the outline closes.
                Return Enumerable.Range(0, 49).Select(Function(i As Integer) New PointF(x + width / 2.0F + width / 2.0F * CSng(Math.Cos(i * Math.PI / 24.0)), y + height / 2.0F + height / 2.0F * CSng(Math.Sin(i * Math.PI / 24.0)))).ToArray()
            Case "Arrow"
                ' The shaft goes from low to high, then the path runs barb, tip, barb, so one
                ' polyline draws the head. Each barb is 0.025 long, set 0.5 radians from the
                ' reversed shaft direction.
                Dim angle As Double = Math.Atan2(high.Y - low.Y, high.X - low.X)
                Return {
                    low, high,
                    New PointF(high.X - CSng(Math.Cos(angle - 0.5) * 0.025), high.Y - CSng(Math.Sin(angle - 0.5) * 0.025)),
                    high,
                    New PointF(high.X - CSng(Math.Cos(angle + 0.5) * 0.025), high.Y - CSng(Math.Sin(angle + 0.5) * 0.025))}
            Case Else
                Return mark.Points.ToArray()
        End Select
    End Function

    Public Shared Sub DrawMark(g As Graphics, mark As SilaArchiveMark, size As Size)
        If mark.Points.Count = 0 Then Return
        ' Fractions are scaled by the full image size, which Render supplies as source.Size.
        Dim points = MarkPoints(mark).Select(Function(p) New PointF(p.X * size.Width, p.Y * size.Height)).ToArray()
        Dim markColor = Color.FromArgb(mark.ColorArgb)
        ' Pen width is proportional to image width. For example, Width 3 on a 2000-pixel image
        ' gives 6 pixels, with a minimum of 1.
        Using markPen = New Pen(markColor, Math.Max(1.0F, mark.Width * size.Width / 1000.0F))
            Using brush = New SolidBrush(markColor)
                If mark.Kind = "Text" Then
                    Using textFont = New Font("Segoe UI", Math.Max(12.0F, mark.Width * size.Width / 150.0F), FontStyle.Regular, GraphicsUnit.Pixel)
                        Using format = New StringFormat With {.FormatFlags = StringFormatFlags.DirectionRightToLeft}
                            Dim origin = points(0)
                            ' Text is laid out right-to-left and ends at the origin. The box
                            ' extends left by half the image width, or less near the left edge.
                            ' The font is Width*imageWidth/150 pixels, at least 12, so Width 3 at
                            ' 2000 pixels gives 40.
                            Dim usableWidth = Math.Max(1.0F, Math.Min(origin.X, size.Width * 0.5F))
                            g.DrawString(mark.Text, textFont, brush, New RectangleF(origin.X - usableWidth, origin.Y, usableWidth, Math.Max(80.0F, size.Height * 0.15F)), format)
                        End Using
                    End Using
                    Return
                End If
                If mark.Kind = "Highlight" AndAlso points.Length > 2 Then
                    ' The highlight fill uses alpha 65 of 255 so the underlying content shows
                    ' through.
                    Using highlight = New SolidBrush(Color.FromArgb(65, markColor))
                        g.FillPolygon(highlight, points)
                    End Using
                    Return
                End If
                ' A non-text mark with a single point draws nothing.
                If points.Length > 1 Then g.DrawLines(markPen, points)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each frame of the original is rendered with the recipe page at the same index. A single
    ''' frame becomes a PNG unless the target extension is .tif; in that case it takes the TIFF
    ''' path, and the loop does not run.
    ''' </summary>
    Public Shared Sub SaveImages(original As String, target As String, recipe As SilaArchiveDrawingRecipe)
        Using img = Image.FromFile(original)
            Dim dimension = New FrameDimension(img.FrameDimensionsList(0))
            Dim frames = img.GetFrameCount(dimension)
            If frames = 1 AndAlso Not IO.Path.GetExtension(target).ToLowerInvariant() = ".tif" Then
                Using pngBitmap = Render(img, recipe.Page(0))
                    pngBitmap.Save(target, ImageFormat.Png)
                End Using
                Return
            End If

            Dim codec = ImageCodecInfo.GetImageEncoders().First(Function(x) x.FormatID = ImageFormat.Tiff.Guid)
            ' Render draws whichever frame is active, so the frame must be selected before each
            ' call.
            img.SelectActiveFrame(dimension, 0)
            Using firstBitmap = Render(img, recipe.Page(0))
                Using saveParameters = New EncoderParameters(1)
                    ' The GDI+ multi-frame sequence is used here: Save with MultiFrame opens the
                    ' file, each SaveAdd appends a page, and Flush closes it. firstBitmap must
                    ' stay alive for the whole sequence.
                    saveParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.MultiFrame))
                    firstBitmap.Save(target, codec, saveParameters)
                    For index = 1 To frames - 1
                        img.SelectActiveFrame(dimension, index)
                        Using nextBitmap = Render(img, recipe.Page(index))
                            Using addParameters = New EncoderParameters(1)
                                addParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.FrameDimensionPage))
                                firstBitmap.SaveAdd(nextBitmap, addParameters)
                            End Using
                        End Using
                    Next
                    Using endParameters = New EncoderParameters(1)
                        endParameters.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(EncoderValue.Flush))
                        firstBitmap.SaveAdd(endParameters)
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Public Shared Sub SavePdf(original As String, target As String, recipe As SilaArchiveDrawingRecipe, author As String)
        Using processor = New PdfDocumentProcessor()
            processor.LoadDocument(original)
            ' If the document's permissions forbid annotation changes, saving is refused before
            ' any page is touched.
            If Not processor.Document.AllowAnnotationsAndFormsModifying Then Throw New UnauthorizedAccessException("صلاحيات PDF لا تسمح بإضافة العلامات.")
            For Each page As SilaArchivePageEdits In recipe.Pages
                ' page.Number indexes both page lists directly, and the crop box is what
                ' fractional points are measured against.
                Dim bounds = processor.Document.Pages(page.Number).CropBox
                Dim pdf = processor.DocumentFacade.Pages(page.Number)
                For Each mark As SilaArchiveMark In page.Marks
                    If mark.Points.Count = 0 Then Continue For
                    Dim wrgb = Color.FromArgb(mark.ColorArgb)
                    Dim pdfColor = New PdfRGBColor(wrgb.R / 255.0, wrgb.G / 255.0, wrgb.B / 255.0)
                    Dim points = MarkPoints(mark).Select(Function(p) PdfPosition(p, bounds, pdf.RotationAngle)).ToList()

                    If mark.Kind = "Text" Then
                        Dim origin = points(0)
                        ' This rectangle matches the raster text box. It ends at the origin and
                        ' extends leftward by up to half the page width and downward by up to 15%
                        ' of the page height, and it is clamped to the crop box.
                        Dim text = pdf.AddFreeTextAnnotation(New PdfRectangle(Math.Max(bounds.Left, origin.X - bounds.Width * 0.5), Math.Max(bounds.Bottom, origin.Y - bounds.Height * 0.15), Math.Max(bounds.Left + 1.0, origin.X), origin.Y), mark.Text)
                        text.FontName = "Segoe UI"
                        text.FontSize = Math.Max(10.0, mark.Width * bounds.Width / 150.0)
                        text.FontColor = pdfColor
                        text.Author = author
                        text.InteriorColor = Nothing
                        text.Color = Nothing
                        text.BorderWidth = 0
                        text.TextJustification = PdfTextJustification.RightJustified
                        ' The annotation is rotated opposite to the page: a page rotation of 90
                        ' gives 270.
                        text.RotationAngle = (360 - pdf.RotationAngle) Mod 360
                    ElseIf mark.Kind = "Highlight" AndAlso points.Count >= 3 Then
                        Dim rect = New PdfRectangle(points.Min(Function(p) p.X), points.Min(Function(p) p.Y), points.Max(Function(p) p.X), points.Max(Function(p) p.Y))

                        ' If the text markup call returns Nothing, a filled square with the same
                        ' rectangle and opacity is added instead.
                        Dim markup = pdf.AddTextMarkupAnnotation(rect, PdfTextMarkupAnnotationType.Highlight)
                        If markup IsNot Nothing Then
                            markup.Color = pdfColor
                            markup.Opacity = 0.25
                            markup.Author = author
                        Else
                            Dim shape = pdf.AddSquareAnnotation(rect)
                            shape.InteriorColor = pdfColor
                            shape.Color = pdfColor
                            shape.BorderWidth = 0
                            shape.Opacity = 0.25
                            shape.Author = author
                        End If
                    ElseIf points.Count > 1 Then
                        Dim ink = pdf.AddInkAnnotation(New List(Of IList(Of PdfPoint))() From {points})
                        ink.Color = pdfColor
                        ' This uses the same width-to-page ratio as the raster pen, but there is
                        ' no one-unit minimum.
                        ink.BorderWidth = mark.Width * bounds.Width / 1000.0
                        ink.Author = author
                    End If
                Next
            Next
            processor.SaveDocument(target)
        End Using

    End Sub

    ''' <summary>
    ''' Points are fractions of the page as displayed, with the origin at top-left and y pointing
    ''' down. They are mapped back through the page rotation, which is first normalized into 0 to
    ''' 359, so -90 is treated as 270. At rotation 90, the point (0.2, 0.3) becomes x 0.3 and y 0.8.
    ''' </summary>
    Private Shared Function PdfPosition(point As PointF, bounds As PdfRectangle, rotation As Integer) As PdfPoint
        Dim x = point.X
        Dim y = point.Y
        Select Case ((rotation Mod 360) + 360) Mod 360
            Case 90
                x = point.Y
                y = 1.0F - point.X
            Case 180
                x = 1.0F - point.X
                y = 1.0F - point.Y
            Case 270
                x = 1.0F - point.Y
                y = point.X
        End Select
        ' PDF y increases upward, so y is subtracted from the top of the crop box.
        Return New PdfPoint(bounds.Left + x * bounds.Width, bounds.Top - y * bounds.Height)
    End Function
End Class
