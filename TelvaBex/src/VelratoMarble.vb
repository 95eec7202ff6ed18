' Draws a plan sketch of a rectangular marble piece and does the money and measurement arithmetic
' for pieces, edges and service operations. RenderPng makes a bitmap and calls Draw. Draw calls
' BodyBounds to size a rectangle with the piece's length-to-width ratio, then paints it in layers:
' fill, the four edge lines, text labels, optional edge letters, a markup object, then notes
' parsed from JSON. Both classes read the same SilaMarbleEdges flags; in the sketch,
' LengthOne/LengthTwo are the top and bottom lines and WidthOne/WidthTwo the left and right lines.
' VelratoMarbleMath turns centimetre sizes into square metres and linear metres, picks a quantity
' by unit, and computes wages, discount shares and rate text.
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.IO

''' <summary>
''' Only shared members and a private constructor, so the class is never instantiated.
''' </summary>
Public NotInheritable Class VelratoMarbleSketchRenderer
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the body rectangle it drew, so callers can map later input onto the sketch. Each
    ''' step paints over the steps before it, so notes and markup end up above labels and edge
    ''' lines.
    ''' </summary>
    Public Shared Function Draw(g As Graphics, bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, pieceCount As Decimal, edges As SilaMarbleEdges, palette As VelratoMarbleSketchPalette, Optional hover As SilaMarbleEdges = SilaMarbleEdges.None, Optional markup As ISilaMarbleSketchMarkup = Nothing, Optional markupJson As String = Nothing) As RectangleF
        g.SmoothingMode = SmoothingMode.AntiAlias
        If Not palette.Background.IsEmpty Then
            Using bg = New SolidBrush(palette.Background)
                g.FillRectangle(bg, bounds)
            End Using
        End If
        ' The body is computed before any edge or label, because every later coordinate is an
        ' offset from it.
        Dim body = BodyBounds(bounds, lengthCm, widthCm, palette)
        Using fill = New SolidBrush(palette.Fill)
            g.FillRectangle(fill, body)
        End Using
        ' A hovered edge is drawn in the hover style only when it is not already selected (see
        ' DrawEdge).
        DrawEdge(g, palette, edges, hover, SilaMarbleEdges.LengthOne, New PointF(body.Left, body.Top), New PointF(body.Right, body.Top))
        DrawEdge(g, palette, edges, hover, SilaMarbleEdges.LengthTwo, New PointF(body.Left, body.Bottom), New PointF(body.Right, body.Bottom))
        DrawEdge(g, palette, edges, hover, SilaMarbleEdges.WidthOne, New PointF(body.Left, body.Top), New PointF(body.Left, body.Bottom))
        DrawEdge(g, palette, edges, hover, SilaMarbleEdges.WidthTwo, New PointF(body.Right, body.Top), New PointF(body.Right, body.Bottom))
        If palette.ShowLabels AndAlso palette.LabelFont IsNot Nothing Then
            Using text = New SolidBrush(palette.Text), format = New StringFormat()
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Center
                format.FormatFlags = StringFormatFlags.DirectionRightToLeft
                ' The length label sits in a 25-pixel strip above the body, 25 pixels wider than
                ' the body on each side, so short bodies still fit the text.
                g.DrawString("ط · " & lengthCm.ToString("0.###", CultureInfo.InvariantCulture) & " سم", palette.LabelFont, text, New RectangleF(body.Left - 25.0F, body.Top - 30.0F, body.Width + 50.0F, 25.0F), format)
                Dim count As String = pieceCount.ToString("0.###", CultureInfo.InvariantCulture) & " قطعة"
                ' With notes present, the piece count moves from the body centre into this bottom
                ' label so that it does not sit under the notes.
                g.DrawString(If(String.IsNullOrEmpty(markupJson), "ط", "ط · " & count), palette.LabelFont, text, New RectangleF(body.Left, body.Bottom + 7.0F, body.Width, 24.0F), format)
                ' Width labels fill the gap beside the body, but are never narrower than 55
                ' pixels, even when the body nearly fills the bounds.
                g.DrawString("ع" & Environment.NewLine & widthCm.ToString("0.###", CultureInfo.InvariantCulture) & " سم", palette.LabelFont, text, New RectangleF(bounds.Left + 2.0F, body.Top, Math.Max(55.0F, body.Left - 10.0F), body.Height), format)
                g.DrawString("ع" & Environment.NewLine & widthCm.ToString("0.###", CultureInfo.InvariantCulture) & " سم", palette.LabelFont, text, New RectangleF(body.Right + 10.0F, body.Top, Math.Max(55.0F, bounds.Right - body.Right - 12.0F), body.Height), format)
                If String.IsNullOrEmpty(markupJson) Then
                    g.DrawString(count, palette.LabelFont, text, body, format)
                End If
            End Using
        End If
        If palette.EdgeLabelPixelSize > 0.0F Then DrawEdgeLabels(g, body, edges, palette)
        If markup IsNot Nothing Then markup.Paint(g, body)
        If Not String.IsNullOrWhiteSpace(markupJson) Then DrawNotes(g, body, lengthCm, widthCm, markupJson, palette)
        Return body
    End Function

    ''' <summary>
    ''' Notes need both sizes to be positive and the JSON to parse into at least one shape; anything
    ''' else silently draws nothing.
    ''' </summary>
    Private Shared Sub DrawNotes(g As Graphics, body As RectangleF, lengthCm As Decimal, widthCm As Decimal, markupJson As String, palette As VelratoMarbleSketchPalette)
        If lengthCm <= 0D OrElse widthCm <= 0D Then Return
        Dim markup As VelratoMarbleSketchMarkup = Nothing
        If Not VelratoMarbleSketchMarkup.TryParse(markupJson, markup) OrElse markup Is Nothing OrElse markup.Shapes.Count = 0 Then Return

        ' Scale is floored at 0.5 so that a zero or negative NoteScale cannot collapse or flip the
        ' notes.
        Dim scale = Math.Max(0.5F, palette.NoteScale)
        Dim noteInk As Color = If(palette.NoteInk.IsEmpty, palette.Text, palette.NoteInk)
        Dim noteFill As Color = If(palette.NoteBackground.IsEmpty, If(palette.Background.IsEmpty, Color.White, palette.Background), palette.NoteBackground)

        ' The transform is saved and then restored in Finally, so the translation and scaling
        ' never leak into drawing done after this call, even if the painter throws.
        Dim preserve = g.Save()
        Try
            g.TranslateTransform(body.Left, body.Top)
            g.ScaleTransform(scale, scale)
            ' The area is divided by the scale so that, once the scale transform is applied, it
            ' covers exactly the body; at scale 2 a 300×100 body becomes a 150×100-unit area that
            ' is drawn at 300×100.
            Dim noteArea = New RectangleF(0.0F, 0.0F, body.Width / scale, body.Height / scale)
            Dim mode = If(palette.NoteNumbered, SilaMarbleSketchLabelMode.Numbered, VelratoMarbleSketchMarkupPainter.AutoLabelMode(noteArea.Width))
            Dim labelFont As Font = Nothing
            Try
                labelFont = New Font(If(palette.LabelFont Is Nothing, "Segoe UI", palette.LabelFont.FontFamily.Name), 9.0F, FontStyle.Regular, GraphicsUnit.Point)
                VelratoMarbleSketchMarkupPainter.Draw(g, noteArea, lengthCm, widthCm, markup, noteInk, noteFill, labelFont, mode, -1, palette.NoteLineWidth, palette.NoteTypedOnly)
            Finally
                If labelFont IsNot Nothing Then labelFont.Dispose()
            End Try
        Finally
            g.Restore(preserve)
        End Try
    End Sub

    ''' <summary>
    ''' Fits a rectangle with the length:width ratio into the bounds minus the palette insets, then
    ''' centres it. For example, with room of 300×200 and 200×50 cm, the aspect is 4; if MaxAspect
    ''' is 3 it clamps to 3, the height is 300/3=100 (under 200), and the body is 300×100.
    ''' </summary>
    Public Shared Function BodyBounds(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, Optional palette As VelratoMarbleSketchPalette = Nothing) As RectangleF
        If palette Is Nothing Then palette = New VelratoMarbleSketchPalette()
        Dim maxWidth = Math.Max(20.0F, bounds.Width - palette.InsetX)
        Dim maxHeight = Math.Max(20.0F, bounds.Height - palette.InsetY)
        ' A width of zero or less gives a square, and length is floored at 1 so a zero length
        ' still gives a positive ratio.
        Dim aspect = If(widthCm <= 0D, 1.0F, CSng(Math.Max(lengthCm, 1D) / widthCm))
        If palette.MaxAspect >= 1.0F Then aspect = Math.Max(1.0F / palette.MaxAspect, Math.Min(palette.MaxAspect, aspect))
        Dim w = maxWidth
        Dim h = w / Math.Max(aspect, 0.01F)
        ' When the full width would make the body too tall, height becomes the limit and width
        ' follows from the aspect.
        If h > maxHeight Then
            h = maxHeight
            w = h * aspect
        End If
        ' The minimum sizes are applied after the fit, so a tiny body can be larger than the
        ' bounds and get a negative centred offset.
        w = Math.Max(palette.MinBodyWidth, w)
        h = Math.Max(palette.MinBodyHeight, h)
        Return New RectangleF(bounds.Left + (bounds.Width - w) / 2.0F, bounds.Top + (bounds.Height - h) / 2.0F, w, h)
    End Function

    ''' <summary>
    ''' Draws one letter beside each selected edge: the length letter above or below, the width
    ''' letter left or right. The text boxes are sized from EdgeLabelPixelSize, 1.2× high for the
    ''' top/bottom strips and 1.6× wide for the side strips.
    ''' </summary>
    Private Shared Sub DrawEdgeLabels(g As Graphics, body As RectangleF, edges As SilaMarbleEdges, palette As VelratoMarbleSketchPalette)
        Using edgeFont = New Font("Segoe UI", palette.EdgeLabelPixelSize, FontStyle.Regular, GraphicsUnit.Pixel), text = New SolidBrush(palette.Text), format = New StringFormat()
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            format.FormatFlags = StringFormatFlags.DirectionRightToLeft
            Dim lengthLabelHeight = palette.EdgeLabelPixelSize * 1.2F
            Dim width = palette.EdgeLabelPixelSize * 1.6F
            If (edges And SilaMarbleEdges.LengthOne) <> 0 Then g.DrawString("ط", edgeFont, text, New RectangleF(body.Left, body.Top - 3.0F - lengthLabelHeight, body.Width, lengthLabelHeight), format)
            If (edges And SilaMarbleEdges.LengthTwo) <> 0 Then g.DrawString("ط", edgeFont, text, New RectangleF(body.Left, body.Bottom + 3.0F, body.Width, lengthLabelHeight), format)
            If (edges And SilaMarbleEdges.WidthOne) <> 0 Then g.DrawString("ع", edgeFont, text, New RectangleF(body.Left - 8.0F - width, body.Top, width, body.Height), format)
            If (edges And SilaMarbleEdges.WidthTwo) <> 0 Then g.DrawString("ع", edgeFont, text, New RectangleF(body.Right + 8.0F, body.Top, width, body.Height), format)
        End Using
    End Sub

    Private Shared Sub DrawEdge(g As Graphics, palette As VelratoMarbleSketchPalette, edges As SilaMarbleEdges, hover As SilaMarbleEdges, edge As SilaMarbleEdges, first As PointF, last As PointF)
        ' Selection needs all bits of this edge; hover is an exact match, so a hover value that
        ' combines several edges highlights none of them.
        Dim selected = (edges And edge) = edge
        Dim lineColor = If(selected, palette.Selected, If(hover = edge, palette.Hover, palette.Line))
        Using edgePen = New Pen(lineColor, If(selected OrElse hover = edge, palette.ActiveWidth, palette.IdleWidth))
            edgePen.StartCap = LineCap.Round
            edgePen.EndCap = LineCap.Round
            g.DrawLine(edgePen, first, last)
        End Using
    End Sub

    ''' <summary>
    ''' Both canvas sides are floored at 20 pixels. The bitmap is set to 96 DPI so point-sized fonts
    ''' render at a known pixel size. It is cleared to transparent, drawn with the print palette and
    ''' no hover, and returned as PNG bytes.
    ''' </summary>
    Public Shared Function RenderPng(widthPx As Integer, heightPx As Integer, lengthCm As Decimal, widthCm As Decimal, pieceCount As Decimal, edges As SilaMarbleEdges, Optional markup As ISilaMarbleSketchMarkup = Nothing, Optional markupJson As String = Nothing) As Byte()
        Using canvas = New Bitmap(Math.Max(20, widthPx), Math.Max(20, heightPx), Imaging.PixelFormat.Format32bppArgb)
            canvas.SetResolution(96.0F, 96.0F)
            Using g = Graphics.FromImage(canvas)
                g.Clear(Color.Transparent)
                Draw(g, New RectangleF(0.0F, 0.0F, canvas.Width, canvas.Height), lengthCm, widthCm, pieceCount, edges, VelratoMarbleSketchPalette.ForPrint(), SilaMarbleEdges.None, markup, markupJson)
            End Using
            Using output = New MemoryStream()
                canvas.Save(output, Imaging.ImageFormat.Png)
                Return output.ToArray()
            End Using
        End Using
    End Function
End Class

Public NotInheritable Class VelratoMarbleMath
    ''' <summary>
    ''' Explains the letter codes that EdgeCodes and the sketch labels produce: ط for a length edge
    ''' and ع for a width edge, each with a count.
    ''' </summary>
    Public Const EdgeLegend As String = "ط = طول، ع = عرض، والرقم عدد الحواف"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Square centimetres divided by 10,000 give square metres: 120×60 cm × 2 pieces =
    ''' 14,400/10,000 = 1.44 m².
    ''' </summary>
    Public Shared Function Area(lengthCm As Decimal, widthCm As Decimal, count As Decimal) As Decimal
        ValidateDimensions(lengthCm, widthCm, count)
        Return lengthCm * widthCm * count / 10000D
    End Function

    ''' <summary>
    ''' Works out whether length and width are in metres or centimetres by checking which reading
    ''' reproduces lineQuantity within 0.0015, and always returns centimetres. A zero or negative
    ''' factor counts as 1. For example, 120×60 with quantity 0.72 fails the raw product (7,200),
    ''' but 1.2×0.6 matches, so {120, 60} is returned. Input of 1.2×0.6 with quantity 0.72 matches
    ''' the raw product and falls through to ×100.
    ''' </summary>
    Public Shared Function InvoiceLineCentimetres(length As Decimal, width As Decimal, thickness As Decimal, count As Decimal, lineQuantity As Decimal) As Decimal()
        ' With no usable size, returns a two-element array of zeros.
        If length <= 0D AndAlso width <= 0D Then Return New Decimal(1) {}
        Dim one = Function(value As Decimal) If(value > 0D, value, 1D)
        Dim cm = one(count)
        Dim volume = one(length) * one(width) * one(thickness) * cm
        If lineQuantity > 0D AndAlso Math.Abs(lineQuantity - volume) > 0.0015D Then
            Dim meter = one(length / 100D) * one(width / 100D) * one(thickness) * cm
            If Math.Abs(lineQuantity - meter) <= 0.0015D Then
                Return New Decimal() {Math.Max(length, 0D), Math.Max(width, 0D)}
            End If
        End If
        ' Also reached when lineQuantity is zero or negative, or when neither reading matches; the
        ' sizes are then treated as metres.
        Return New Decimal() {Math.Max(length, 0D) * 100D, Math.Max(width, 0D) * 100D}
    End Function

    ''' <summary>
    ''' Adds the length of each selected edge and converts centimetres to metres: 120×60 cm with
    ''' both length edges and one width edge, 2 pieces, gives (240+60)×2/100 = 6 m.
    ''' </summary>
    Public Shared Function EdgeLength(lengthCm As Decimal, widthCm As Decimal, count As Decimal, edges As SilaMarbleEdges) As Decimal
        ValidateDimensions(lengthCm, widthCm, count)
        ' Any flag outside the four edges is rejected rather than ignored.
        If (edges And Not (SilaMarbleEdges.LengthOne Or SilaMarbleEdges.LengthTwo Or SilaMarbleEdges.WidthOne Or SilaMarbleEdges.WidthTwo)) <> SilaMarbleEdges.None Then Throw New ArgumentOutOfRangeException(NameOf(edges))
        Dim lengthCount = If((edges And SilaMarbleEdges.LengthOne) <> SilaMarbleEdges.None, 1D, 0D) + If((edges And SilaMarbleEdges.LengthTwo) <> SilaMarbleEdges.None, 1D, 0D)
        Dim widthCount = If((edges And SilaMarbleEdges.WidthOne) <> SilaMarbleEdges.None, 1D, 0D) + If((edges And SilaMarbleEdges.WidthTwo) <> SilaMarbleEdges.None, 1D, 0D)
        Return (lengthCm * lengthCount + widthCm * widthCount) * count / 100D
    End Function

    ''' <summary>
    ''' A manual quantity overrides the unit formula, and the group's sizes are not checked on that
    ''' path; the formula paths validate through Area or EdgeLength.
    ''' </summary>
    Public Shared Function Quantity(unit As SilaMarbleUnit, group As VelratoMarbleGroupDraft, edges As SilaMarbleEdges, Optional manual As Decimal? = Nothing) As Decimal
        If group Is Nothing Then Throw New ArgumentNullException(NameOf(group))
        If Not [Enum].IsDefined(GetType(SilaMarbleUnit), unit) Then Throw New ArgumentOutOfRangeException(NameOf(unit))
        If manual.HasValue Then
            If manual.Value < 0D Then Throw New ArgumentOutOfRangeException(NameOf(manual))
            Return manual.Value
        End If
        Select Case unit
            Case SilaMarbleUnit.LinearMeter : Return EdgeLength(group.LengthCm, group.WidthCm, group.PieceCount, edges)
            Case SilaMarbleUnit.SquareMeter : Return Area(group.LengthCm, group.WidthCm, group.PieceCount)
            Case SilaMarbleUnit.Piece : Return group.PieceCount
            Case SilaMarbleUnit.Operation : Return 1D
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(unit))
        End Select
    End Function

    ''' <summary>
    ''' Value kind multiplies quantity by rate; Percent takes rate percent of netServiceAmount and
    ''' ignores quantity. Both round to 4 decimals with halves away from zero.
    ''' </summary>
    Public Shared Function CalculateWage(kind As SilaMarbleRateKind, rate As Decimal, quantity As Decimal, netServiceAmount As Decimal) As Decimal
        If rate < 0D OrElse quantity < 0D Then Throw New ArgumentOutOfRangeException(NameOf(rate))
        Select Case kind
            Case SilaMarbleRateKind.Value : Return Decimal.Round(quantity * rate, 4, MidpointRounding.AwayFromZero)
            Case SilaMarbleRateKind.Percent : Return Decimal.Round(netServiceAmount * rate / 100D, 4, MidpointRounding.AwayFromZero)
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(kind))
        End Select
    End Function

    ''' <summary>
    ''' Piece counts must be whole numbers from 1 to 1,000,000, and sizes may be zero here, but no
    ''' more than 100,000 cm.
    ''' </summary>
    Public Shared Sub ValidateGroupDimensions(group As VelratoMarbleGroupDraft)
        If group Is Nothing Then Throw New ArgumentNullException(NameOf(group))
        If group.PieceCount <= 0D OrElse group.PieceCount <> Decimal.Truncate(group.PieceCount) OrElse group.PieceCount > 1000000D OrElse group.LengthCm < 0D OrElse group.WidthCm < 0D OrElse group.LengthCm > 100000D OrElse group.WidthCm > 100000D Then
            Throw New ArgumentException("المقاسات أو عدد القطع غير صحيح.")
        End If
        ' A material line with no sizes at all is allowed only if every metre-based operation has
        ' a manual quantity. A wage quantity is required only for a positive Value rate per metre.
        If group.MaterialLineID.HasValue AndAlso group.LengthCm = 0D AndAlso group.WidthCm = 0D Then
            For Each operation In group.Operations
                If (CInt(operation.SalesUnit) = CInt(SilaMarbleUnit.LinearMeter) OrElse operation.SalesUnit = SilaMarbleUnit.SquareMeter) AndAlso Not operation.ManualSalesQuantity.HasValue Then
                    Throw New ArgumentException("أدخل كمية يدوية للمصنعية «" & operation.ServiceName & "»؛ لا يوجد مقاس.")
                End If
                If CInt(operation.WageKind) = CInt(SilaMarbleRateKind.Value) AndAlso operation.WageRate > 0D AndAlso (CInt(operation.WageUnit) = CInt(SilaMarbleUnit.LinearMeter) OrElse operation.WageUnit = SilaMarbleUnit.SquareMeter) AndAlso Not operation.ManualWageQuantity.HasValue Then
                    Throw New ArgumentException("أدخل كمية أجر يدوية للمصنعية «" & operation.ServiceName & "»؛ لا يوجد مقاس.")
                End If
            Next
        ElseIf group.MaterialLineID.HasValue OrElse group.Operations.Any(Function(operation) Not operation.ManualSalesQuantity.HasValue AndAlso (CInt(operation.SalesUnit) = CInt(SilaMarbleUnit.LinearMeter) OrElse operation.SalesUnit = SilaMarbleUnit.SquareMeter) OrElse (CInt(operation.WageKind) = CInt(SilaMarbleRateKind.Value) AndAlso operation.WageRate > 0D AndAlso Not operation.ManualWageQuantity.HasValue AndAlso (CInt(operation.WageUnit) = CInt(SilaMarbleUnit.LinearMeter) OrElse operation.WageUnit = SilaMarbleUnit.SquareMeter))) Then
            ValidateDimensions(group.LengthCm, group.WidthCm, group.PieceCount)
        End If
    End Sub

    ''' <summary>
    ''' A single trailing percent sign makes the rate a Percent, and any other percent placement
    ''' fails. Character code 1642 is first turned into "%". The current culture is tried before the
    ''' invariant one, and negatives fail. kind is set even when the method returns False.
    ''' </summary>
    Public Shared Function ParseRate(text As String, ByRef kind As SilaMarbleRateKind, ByRef rate As Decimal) As Boolean
        Dim value = If(text, "").Trim().Replace(ChrW(1642), "%")
        kind = If(value.EndsWith("%", StringComparison.Ordinal), SilaMarbleRateKind.Percent, SilaMarbleRateKind.Value)
        If value.Contains("%") AndAlso (Not value.EndsWith("%", StringComparison.Ordinal) OrElse value.IndexOf("%"c) <> value.LastIndexOf("%"c)) Then Return False
        value = value.Replace("%", "").Trim()
        Return (Decimal.TryParse(value, NumberStyles.Number, CultureInfo.CurrentCulture, rate) OrElse Decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, rate)) AndAlso rate >= 0D
    End Function

    Public Shared Function RateText(kind As SilaMarbleRateKind, rate As Decimal) As String
        ' Up to four decimals in the current culture, with "%" added for percent, so ParseRate can
        ' read the text back.
        Return rate.ToString("0.####", CultureInfo.CurrentCulture) & If(kind = SilaMarbleRateKind.Percent, "%", "")
    End Function

    Public Shared Function UnitName(unit As SilaMarbleUnit) As String
        Select Case unit
            Case SilaMarbleUnit.LinearMeter : Return "متر طولي"
            Case SilaMarbleUnit.SquareMeter : Return "م²"
            Case SilaMarbleUnit.Piece : Return "قطعة"
            Case SilaMarbleUnit.Operation : Return "عملية"
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(unit))
        End Select
    End Function

    Public Shared Function EdgeText(edges As SilaMarbleEdges) As String
        Return EdgeCodes(edges)
    End Function

    ''' <summary>
    ''' Counts the selected edges on each axis: both length edges plus one width edge give "2-ط،
    ''' 1-ع". No edges give an empty string.
    ''' </summary>
    Public Shared Function EdgeCodes(edges As SilaMarbleEdges) As String
        Dim lengthCount = If((edges And SilaMarbleEdges.LengthOne) <> 0, 1, 0) + If((edges And SilaMarbleEdges.LengthTwo) <> 0, 1, 0)
        Dim widthCount = If((edges And SilaMarbleEdges.WidthOne) <> 0, 1, 0) + If((edges And SilaMarbleEdges.WidthTwo) <> 0, 1, 0)
        Dim parts = New List(Of String)()
        If lengthCount > 0 Then parts.Add(lengthCount.ToString(CultureInfo.InvariantCulture) & "-ط")
        If widthCount > 0 Then parts.Add(widthCount.ToString(CultureInfo.InvariantCulture) & "-ع")
        Return String.Join("، ", parts)
    End Function

    ''' <summary>
    ''' Splits a header discount across lines in proportion to the absolute base amount (amount ×
    ''' exchange rate). Each share is rounded to 4 decimals. Line IDs must be positive and unique,
    ''' and null lines throw.
    ''' </summary>
    Public Shared Function AllocateDiscount(lines As IEnumerable(Of SilaMarbleDiscountInput), headerBaseDiscount As Decimal) As Dictionary(Of Long, Decimal)
        If lines Is Nothing Then Throw New ArgumentNullException(NameOf(lines))
        Dim list = lines.ToList()
        Dim allocations = New Dictionary(Of Long, Decimal)()
        Dim total = 0D
        Dim lastLine As Long = 0
        For Each line In list
            If line Is Nothing OrElse line.LineID <= 0 OrElse allocations.ContainsKey(line.LineID) Then Throw New ArgumentException("هوية سطر الخصم غير صحيحة.")
            allocations.Add(line.LineID, 0D)
            Dim weight = Math.Abs(line.Amount * line.ExchangeRate)
            total += weight
            If weight <> 0D Then lastLine = Math.Max(lastLine, line.LineID)
        Next
        ' When every weight is zero, each line gets 0 and the discount is left unassigned.
        If total = 0D Then Return allocations
        Dim assigned = 0D
        For Each line In list
            Dim share = Decimal.Round(headerBaseDiscount * Math.Abs(line.Amount * line.ExchangeRate) / total, 4, MidpointRounding.AwayFromZero)
            allocations(line.LineID) = share
            assigned += share
        Next
        ' The rounding remainder goes to the highest line ID with a non-zero weight, so the shares
        ' sum exactly to the discount: three equal lines sharing 1 get 0.3333 each, and that line
        ' gets an extra 0.0001.
        allocations(lastLine) += headerBaseDiscount - assigned
        Return allocations
    End Function

    ''' <summary>
    ''' Stricter than ValidateGroupDimensions: length and width must be above zero, and the count
    ''' must be a positive whole number within the same limits.
    ''' </summary>
    Public Shared Sub ValidateDimensions(lengthCm As Decimal, widthCm As Decimal, count As Decimal)
        If lengthCm <= 0D OrElse widthCm <= 0D OrElse count <= 0D OrElse count <> Decimal.Truncate(count) Then
            Throw New ArgumentException("الطول والعرض موجبان، وعدد القطع عدد صحيح موجب.")
        End If
        If lengthCm > 100000D OrElse widthCm > 100000D OrElse count > 1000000D Then
            Throw New ArgumentException("المقاسات أو عدد القطع تتجاوز الحدود المسموحة.")
        End If
    End Sub

    ''' <summary>
    ''' For Value, the wage is treated as a base amount: it is signed, divided by the exchange rate
    ''' for currency, then multiplied back for base. Rate 5 × quantity 3, sign −1, rate 2 gives
    ''' currency −7.5 and base −15. Percent is computed on netServiceCurrency directly.
    ''' </summary>
    Public Shared Function CalculateWageAmounts(kind As SilaMarbleRateKind, rate As Decimal, quantity As Decimal, netServiceCurrency As Decimal, exchangeRate As Decimal, Optional documentSign As Decimal = 1D) As SilaMarbleWageAmount
        If exchangeRate <= 0D OrElse (documentSign <> 1D AndAlso documentSign <> -1D) Then Throw New ArgumentException("سعر الصرف أو اتجاه الاستحقاق غير صالح.")
        Dim currency As Decimal
        Select Case kind
            Case SilaMarbleRateKind.Value : currency = Decimal.Round(CalculateWage(kind, rate, quantity, 0D) * documentSign / exchangeRate, 4, MidpointRounding.AwayFromZero)
            Case SilaMarbleRateKind.Percent : currency = CalculateWage(kind, rate, quantity, netServiceCurrency)
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(kind))
        End Select
        ' Base is recomputed from the rounded currency amount, so it can differ from the unrounded
        ' wage in the fourth decimal.
        Return New SilaMarbleWageAmount With {.CurrencyAmount = currency, .BaseAmount = Decimal.Round(currency * exchangeRate, 4, MidpointRounding.AwayFromZero)}
    End Function
End Class
