' Sketch shapes are stored in slab centimetres, and this code turns them into pixel geometry
' inside a body rectangle, and turns pixels back into centimetres. The scaling is a linear map in
' CmToPixel. Points are first resolved through VelratoMarbleSketchMarkup.Resolve or ResolveRect
' and then scaled. ShapePath builds each shape's outline, and Draw, HitTest and CornerArc all take
' their geometry from it, so what is drawn and what can be clicked agree. Every member is shared
' and there is no shared state, so calls can come in any order.
Imports System.Drawing.Drawing2D

''' <summary>
''' Draws the hand notes of a marble slab (VelratoMarbleSketchMarkup) into the slab's body
''' rectangle, and maps between body pixels and slab centimetres. The canvas and the printed
''' drawing both use it, so a note sits in the same place on screen and on paper.
''' </summary>
Public NotInheritable Class VelratoMarbleSketchMarkupPainter
    ''' <summary>Below this body width labels become numbers, listed beside the drawing.</summary>
    Private Const InlineLabelMinWidth As Single = 260.0F

    ''' <summary>
    ''' The private constructor stops anyone creating an instance, because every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function AutoLabelMode(areaWidth As Single) As SilaMarbleSketchLabelMode
        ' A width of 200 gives Numbered, while exactly 260 already gives Inline.
        Return If(areaWidth < InlineLabelMinWidth, SilaMarbleSketchLabelMode.Numbered, SilaMarbleSketchLabelMode.Inline)
    End Function

    Public Shared Function CmToPixel(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, xCm As Single, yCm As Single) As PointF
        ' A zero or negative slab size would divide by zero, so every point collapses to the
        ' top-left corner of bounds.
        If lengthCm <= 0D OrElse widthCm <= 0D Then Return bounds.Location
        ' Length runs along x and width along y. For example, with Left 10, Width 400 and a 200 cm
        ' length, xCm 50 maps to 10 + 50 * 400 / 200 = 110.
        Return New PointF(bounds.Left + xCm * bounds.Width / CSng(lengthCm), bounds.Top + yCm * bounds.Height / CSng(widthCm))
    End Function

    ''' <summary>The slab point under a pixel, clamped to the slab.</summary>
    Public Shared Function PixelToCm(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, px As PointF) As PointF
        ' Degenerate input returns (0, 0) in centimetres rather than a point tied to bounds.
        If lengthCm <= 0D OrElse widthCm <= 0D OrElse bounds.Width <= 0 OrElse bounds.Height <= 0 Then Return PointF.Empty
        Dim x = (px.X - bounds.Left) * CSng(lengthCm) / bounds.Width
        Dim y = (px.Y - bounds.Top) * CSng(widthCm) / bounds.Height
        ' A pixel left of or above bounds gives a negative value, which clamps to 0. One beyond
        ' the far edge clamps to the slab's length or width.
        Return New PointF(Math.Max(0.0F, Math.Min(CSng(lengthCm), x)), Math.Max(0.0F, Math.Min(CSng(widthCm), y)))
    End Function

    ''' <summary>The index of the topmost shape within tolerance pixels of px, or -1.</summary>
    Public Shared Function HitTest(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, markup As VelratoMarbleSketchMarkup, px As PointF, tolerance As Single) As Integer
        If markup Is Nothing Then Return -1
        ' The loop walks backwards because Draw paints in list order, so the last shape is on top
        ' and should win the hit.
        For index = markup.Shapes.Count - 1 To 0 Step -1
            Using path = ShapePath(bounds, lengthCm, widthCm, markup.Shapes(index))
                If path Is Nothing Then Continue For
                ' IsOutlineVisible centres the pen on the outline, so a width of twice the
                ' tolerance reaches that far on each side.
                Using pen As New Pen(Color.Black, tolerance * 2.0F)
                    If path.IsOutlineVisible(px, pen) Then Return index
                End Using
                ' For a text shape, a point anywhere inside the path's bounds also hits, not just
                ' a point near its outline.
                If markup.Shapes(index).Kind = VelratoMarbleSketchShape.KindText AndAlso path.GetBounds().Contains(px) Then Return index
            End Using
        Next
        Return -1
    End Function

    ''' <summary>The pixel points where a selected shape shows its handles.</summary>
    Public Shared Function ShapeHandles(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, shape As VelratoMarbleSketchShape) As List(Of PointF)
        Dim result As New List(Of PointF)
        If shape Is Nothing Then Return result
        Select Case shape.Kind
            Case VelratoMarbleSketchShape.KindRect, VelratoMarbleSketchShape.KindEllipse
                ' The four corners of the pixel rectangle, in the order top-left, top-right,
                ' bottom-left, bottom-right.
                Dim r = PixelRect(bounds, lengthCm, widthCm, VelratoMarbleSketchMarkup.ResolveRect(shape, lengthCm, widthCm))
                result.AddRange({r.Location, New PointF(r.Right, r.Top), New PointF(r.Left, r.Bottom), New PointF(r.Right, r.Bottom)})
            Case VelratoMarbleSketchShape.KindCorner
                Dim arc = CornerArc(bounds, lengthCm, widthCm, shape)
                ' A corner shape gets handles only at the two ends of its arc, and none when
                ' CornerArc returns Nothing.
                If arc IsNot Nothing Then result.AddRange({arc.Item1, arc.Item2})
            Case VelratoMarbleSketchShape.KindFree
                ' A free stroke shows its first and last point, so a one-point stroke yields the
                ' same point twice.
                If shape.Points.Count > 0 Then
                    result.Add(ToPixel(bounds, lengthCm, widthCm, shape.Points(0)))
                    result.Add(ToPixel(bounds, lengthCm, widthCm, shape.Points(shape.Points.Count - 1)))
                End If
            Case Else
                ' The remaining kinds show A and B, and skip whichever one is missing.
                For Each point In {shape.A, shape.B}
                    If point IsNot Nothing Then result.Add(ToPixel(bounds, lengthCm, widthCm, point))
                Next
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Draws every shape, the selected one heavier. Labels go beside their shapes (Inline) or as
    ''' numbers (Numbered); typedOnly labels only the shapes that carry typed text.
    ''' </summary>
    Public Shared Sub Draw(g As Graphics, area As RectangleF, lengthCm As Decimal, widthCm As Decimal, markup As VelratoMarbleSketchMarkup,
                           ink As Color, fill As Color, font As Font, mode As SilaMarbleSketchLabelMode, selected As Integer,
                           lineWidth As Single, typedOnly As Boolean)
        If g Is Nothing OrElse markup Is Nothing OrElse lengthCm <= 0D OrElse widthCm <= 0D Then Return
        ' Note texts are matched to shapes by index, which is why the lookup below checks index
        ' against notes.Count.
        Dim notes = markup.NoteTexts()
        ' The counter rises only for labels that are actually drawn, so shapes without a label
        ' leave no gap in the numbering.
        Dim number = 0
        For index = 0 To markup.Shapes.Count - 1
            Dim shape = markup.Shapes(index)
            ' The selected shape is drawn 1.2 px heavier, and round joins and caps keep free
            ' strokes smooth.
            Using pen As New Pen(ink, If(index = selected, lineWidth + 1.2F, lineWidth)) With {.LineJoin = LineJoin.Round, .StartCap = LineCap.Round, .EndCap = LineCap.Round}
                If shape.Dashed Then pen.DashStyle = DashStyle.Dash
                ' An Arrows value of 1 puts a head at B only, and 2 or more puts heads at both
                ' ends.
                If shape.Kind = VelratoMarbleSketchShape.KindLine AndAlso shape.Arrows > 0 Then
                    pen.CustomEndCap = New AdjustableArrowCap(4, 4)
                    If shape.Arrows >= 2 Then pen.CustomStartCap = New AdjustableArrowCap(4, 4)
                End If
                ' A text shape draws no outline. It appears only through its label.
                If shape.Kind <> VelratoMarbleSketchShape.KindText Then
                    Using path = ShapePath(area, lengthCm, widthCm, shape)
                        If path IsNot Nothing Then g.DrawPath(pen, path)
                    End Using
                End If
            End Using
            Dim label As String
            If shape.Kind = VelratoMarbleSketchShape.KindText Then
                label = VelratoMarbleSketchMarkup.CleanText(shape.Text)
            ElseIf typedOnly AndAlso Not VelratoMarbleSketchMarkup.HasTypedText(shape) Then
                Continue For
            Else
                ' If the notes list is shorter than the shape list, the label is empty and the
                ' shape is skipped below.
                label = If(index < notes.Count, notes(index), "")
            End If
            ' An empty label draws nothing and uses up no number.
            If label = "" Then Continue For
            number += 1
            ' Text shapes keep their own words but still take a number. If shape 0 is text, shape
            ' 1 has no label and shape 2 has a note, shape 2 is drawn as "2".
            If mode = SilaMarbleSketchLabelMode.Numbered AndAlso shape.Kind <> VelratoMarbleSketchShape.KindText Then label = number.ToString(Globalization.CultureInfo.InvariantCulture)
            DrawLabel(g, LabelAnchor(area, lengthCm, widthCm, shape), label, ink, fill, font)
        Next
    End Sub

    Private Shared Sub DrawLabel(g As Graphics, anchor As PointF, text As String, ink As Color, fill As Color, font As Font)
        ' The measured size gives a box centred on the anchor, and the string is drawn from that
        ' box's top-left corner.
        Dim size = g.MeasureString(text, font)
        Dim box As New RectangleF(anchor.X - size.Width / 2.0F, anchor.Y - size.Height / 2.0F, size.Width, size.Height)
        ' An alpha of 220 makes the backing nearly opaque, so the label stays readable over lines
        ' drawn beneath it.
        Using back As New SolidBrush(Color.FromArgb(220, fill)), fore As New SolidBrush(ink)
            g.FillRectangle(back, box)
            g.DrawString(text, font, fore, box.Location)
        End Using
    End Sub

    Private Shared Function LabelAnchor(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, shape As VelratoMarbleSketchShape) As PointF
        Select Case shape.Kind
            Case VelratoMarbleSketchShape.KindRect, VelratoMarbleSketchShape.KindEllipse
                Dim r = PixelRect(bounds, lengthCm, widthCm, VelratoMarbleSketchMarkup.ResolveRect(shape, lengthCm, widthCm))
                ' Rectangles and ellipses are labelled at the centre of their pixel rectangle.
                Return New PointF(r.Left + r.Width / 2.0F, r.Top + r.Height / 2.0F)
            Case VelratoMarbleSketchShape.KindCorner
                Dim arc = CornerArc(bounds, lengthCm, widthCm, shape)
                If arc Is Nothing Then Return bounds.Location
                ' The anchor is the midpoint of the chord between the arc's ends, which lies
                ' inside the corner rather than on the arc.
                Return New PointF((arc.Item1.X + arc.Item2.X) / 2.0F, (arc.Item1.Y + arc.Item2.Y) / 2.0F)
            Case VelratoMarbleSketchShape.KindFree
                If shape.Points.Count = 0 Then Return bounds.Location
                ' The middle point is chosen by integer division, so both 4 and 5 points pick
                ' index 2.
                Return ToPixel(bounds, lengthCm, widthCm, shape.Points(shape.Points.Count \ 2))
            Case VelratoMarbleSketchShape.KindLine
                Dim a = ToPixel(bounds, lengthCm, widthCm, shape.A), b = ToPixel(bounds, lengthCm, widthCm, shape.B)
                ' The label sits 8 px above the line's midpoint so the text does not cover the
                ' stroke.
                Return New PointF((a.X + b.X) / 2.0F, (a.Y + b.Y) / 2.0F - 8.0F)
            Case Else
                ' Any other kind, including text, anchors at point A.
                Return ToPixel(bounds, lengthCm, widthCm, shape.A)
        End Select
    End Function

    ''' <summary>The outline of a shape in pixels; Nothing for an incomplete shape.</summary>
    Private Shared Function ShapePath(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, shape As VelratoMarbleSketchShape) As GraphicsPath
        ' Every caller checks for Nothing, which is returned for a missing or incomplete shape.
        If shape Is Nothing OrElse Not shape.IsComplete() Then Return Nothing
        ' The caller owns the returned path and disposes it, and each caller here does so with
        ' Using.
        Dim path As New GraphicsPath()
        Select Case shape.Kind
            Case VelratoMarbleSketchShape.KindLine
                path.AddLine(ToPixel(bounds, lengthCm, widthCm, shape.A), ToPixel(bounds, lengthCm, widthCm, shape.B))
            Case VelratoMarbleSketchShape.KindRect
                path.AddRectangle(PixelRect(bounds, lengthCm, widthCm, VelratoMarbleSketchMarkup.ResolveRect(shape, lengthCm, widthCm)))
            Case VelratoMarbleSketchShape.KindEllipse
                path.AddEllipse(PixelRect(bounds, lengthCm, widthCm, VelratoMarbleSketchMarkup.ResolveRect(shape, lengthCm, widthCm)))
            Case VelratoMarbleSketchShape.KindFree
                path.AddLines(shape.Points.Select(Function(p) ToPixel(bounds, lengthCm, widthCm, p)).ToArray())
            Case VelratoMarbleSketchShape.KindCorner
                ' After ClampRadius limits the radius, it is scaled separately per axis, so the
                ' arc becomes elliptical when the two axes have different pixels per centimetre.
                Dim r = CSng(VelratoMarbleSketchMarkup.ClampRadius(shape.Radius, lengthCm, widthCm))
                Dim rx = r * bounds.Width / CSng(lengthCm), ry = r * bounds.Height / CSng(widthCm)
                ' The corner code's last letter "l" picks the left edge and its first letter "t"
                ' picks the top edge. The arc's 2r box is then pushed into that corner of the
                ' body.
                Dim left = If(shape.Corner.EndsWith("l"), bounds.Left, bounds.Right - 2 * rx)
                Dim top = If(shape.Corner.StartsWith("t"), bounds.Top, bounds.Bottom - 2 * ry)
                ' Start angles are measured clockwise from +x with a 90° sweep. For example, "tl"
                ' runs from 180° to 270°. Any code other than tl, tr or br is treated as the
                ' bottom-left corner.
                Dim start = If(shape.Corner = "tl", 180.0F, If(shape.Corner = "tr", 270.0F, If(shape.Corner = "br", 0.0F, 90.0F)))
                ' The 1 px minimum keeps AddArc from getting a zero-sized box when the radius is
                ' 0.
                path.AddArc(left, top, Math.Max(1.0F, 2 * rx), Math.Max(1.0F, 2 * ry), start, 90.0F)
            Case Else
                Dim a = ToPixel(bounds, lengthCm, widthCm, shape.A)
                ' A 12 px square centred on A is what gives text and other point shapes an area
                ' that can be hit.
                path.AddRectangle(New RectangleF(a.X - 6.0F, a.Y - 6.0F, 12.0F, 12.0F))
        End Select
        Return path
    End Function

    ''' <summary>The two ends of a corner's arc in pixels; Nothing when the shape is not a complete corner.</summary>
    Private Shared Function CornerArc(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, shape As VelratoMarbleSketchShape) As Tuple(Of PointF, PointF)
        Using path = ShapePath(bounds, lengthCm, widthCm, shape)
            ' GDI+ stores the arc as Bezier points, so the first and last path points are the
            ' arc's two ends.
            If path Is Nothing OrElse path.PointCount < 2 Then Return Nothing
            Dim points = path.PathPoints
            Return Tuple.Create(points(0), points(points.Length - 1))
        End Using
    End Function

    Private Shared Function ToPixel(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, point As VelratoMarbleSketchPoint) As PointF
        ' The point is resolved against the slab size before the linear pixel scaling is applied.
        Dim cm = VelratoMarbleSketchMarkup.Resolve(point, lengthCm, widthCm)
        Return CmToPixel(bounds, lengthCm, widthCm, cm.X, cm.Y)
    End Function

    Private Shared Function PixelRect(bounds As RectangleF, lengthCm As Decimal, widthCm As Decimal, cm As RectangleF) As RectangleF
        Dim a = CmToPixel(bounds, lengthCm, widthCm, cm.Left, cm.Top)
        Dim b = CmToPixel(bounds, lengthCm, widthCm, cm.Right, cm.Bottom)
        ' FromLTRB rebuilds the rectangle from two mapped corners, so its width and height follow
        ' the same scale as CmToPixel.
        Return RectangleF.FromLTRB(a.X, a.Y, b.X, b.Y)
    End Function
End Class
