' Shows a page image with its edits drawn on top and lets the user mark it up with the mouse. Each
' paint fits the image to the panel, scales it by Zoom and shifts it by the middle-button pan.
' Mouse-down raises BeforeChange and then either picks a mark or creates one. Mouse-move reshapes
' that mark, and mouse-up ends the drag and raises Changed. Every point goes through Map, which
' uses the drawingBounds from the last paint. Points are stored in the same coordinate space as
' Edits.Crop.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class VelratoArchiveCanvas : Inherits DevExpress.XtraEditors.PanelControl
    Public Property Source As Image
    Public Property Edits As SilaArchivePageEdits
    Public Property Tool As String = "Pen"
    Public Property MarkColor As Color = Color.Red
    Public Property MarkWidth As Single = 3
    Public Property Zoom As Single = 1
    Public Event BeforeChange As EventHandler
    Public Event Changed As EventHandler
    ''' <summary>
    ''' The mark being drawn or moved. While it is Nothing, OnMouseMove ignores left drags.
    ''' </summary>
    Dim active As SilaArchiveMark
    Dim lastPoint As PointF
    Dim cropStart As PointF

    ''' <summary>
    ''' Client rectangle where the last paint placed the page. Before the first paint it is empty,
    ''' so Map and the mouse-down hit test have nothing to work with.
    ''' </summary>
    Dim drawingBounds As RectangleF
    Dim pan As PointF
    Dim panStart As Point
    Dim panning As Boolean

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The canvas disposes the image assigned to Source, so it owns that image.
        If disposing AndAlso Source IsNot Nothing Then
            Source.Dispose()
            Source = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Source IsNot Nothing AndAlso Edits IsNot Nothing Then
            Using rendered = SilaArchiveDrawing.Render(Source, Edits)
                ' Fit-to-panel scale times Zoom. With an 800x600 client and a 1600x800 render, the
                ' fit is min(0.5, 0.75) = 0.5, and Zoom 2 gives 1.0, so the page overflows the
                ' panel, is centered, then shifted by pan.
                Dim scale As Single = Math.Min(CSng(ClientSize.Width) / rendered.Width, CSng(ClientSize.Height) / rendered.Height) * Zoom
                drawingBounds = New RectangleF((ClientSize.Width - rendered.Width * scale) / 2 + pan.X, (ClientSize.Height - rendered.Height * scale) / 2 + pan.Y, rendered.Width * scale, rendered.Height * scale)
                e.Graphics.DrawImage(rendered, drawingBounds)
            End Using
        End If
    End Sub
    Private Function Map(point As Point) As PointF
        ' Position inside the drawn page as a 0..1 fraction. Clicks outside the page are clamped
        ' to its edge.
        Dim x = Math.Max(0.0F, Math.Min(1.0F, (point.X - drawingBounds.X) / drawingBounds.Width))
        Dim y = Math.Max(0.0F, Math.Min(1.0F, (point.Y - drawingBounds.Y) / drawingBounds.Height))
        Dim x2 = x, y2 = y
        ' Undoes the quarter-turn rotation of the view before scaling into the crop rectangle. For
        ' example, with Rotation 1 the view point (0.2, 0.7) maps to (0.7, 0.8).
        Select Case Edits.Rotation Mod 4
            Case 1 : x2 = y : y2 = 1 - x
            Case 2 : x2 = 1 - x : y2 = 1 - y
            Case 3 : x2 = 1 - y : y2 = x
        End Select
        Return New PointF(Edits.Crop.X + x2 * Edits.Crop.Width, Edits.Crop.Y + y2 * Edits.Crop.Height)
    End Function
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button = MouseButtons.Middle Then
            panning = True : panStart = e.Location : Me.Capture = True : Return
        End If
        ' Only a left click inside the drawn page starts an edit. The middle button has already
        ' been handled as panning.
        If e.Button <> MouseButtons.Left OrElse Source Is Nothing OrElse Edits Is Nothing OrElse Not drawingBounds.Contains(e.Location) Then Return
        Me.Focus()
        Dim start = Map(e.Location)

        ' Text marks are completed at once as a single point, raising both events, without
        ' starting a drag.
        If Tool = "Text" Then
            Dim t = DevExpress.XtraEditors.XtraInputBox.Show("النص العربي", "كتابة على المستند", "")
            If String.IsNullOrWhiteSpace(t) Then Return
            RaiseEvent BeforeChange(Me, EventArgs.Empty)
            Edits.Marks.Add(New SilaArchiveMark With {.Kind = Tool, .Text = t, .ColorArgb = MarkColor.ToArgb, .Width = MarkWidth, .Points = New List(Of PointF) From {start}})
            RaiseEvent Changed(Me, EventArgs.Empty)
            Me.Invalidate()
            Return
        End If

        RaiseEvent BeforeChange(Me, EventArgs.Empty)
        If Tool = "Move" OrElse Tool = "Erase" Then
            ' Picks the most recently added mark that has any point within 0.05 of the click on
            ' both axes. BeforeChange has already been raised even if nothing is hit.
            active = Edits.Marks.LastOrDefault(Function(mark) mark.Points.Any(Function(p) Math.Abs(p.X - start.X) < 0.05 AndAlso Math.Abs(p.Y - start.Y) < 0.05))
            If active IsNot Nothing AndAlso Tool = "Erase" Then
                Edits.Marks.Remove(active)
                active = Nothing
                RaiseEvent Changed(Me, EventArgs.Empty)
                Me.Invalidate()
            End If
        ElseIf Tool = "Crop" Then
            cropStart = start
        Else
            ' The start point is stored twice. Pen appends to it, while the other tools overwrite
            ' the last point with the drag position.
            active = New SilaArchiveMark With {.Kind = Tool, .ColorArgb = MarkColor.ToArgb, .Width = MarkWidth, .Points = New List(Of PointF) From {start, start}}
            Edits.Marks.Add(active)
        End If
        lastPoint = start
        ' Capture is taken even when Move or Erase hit nothing, so the release still raises
        ' Changed.
        Me.Capture = True
    End Sub
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If panning Then
            pan = New PointF(pan.X + e.X - panStart.X, pan.Y + e.Y - panStart.Y)
            panStart = e.Location
            Me.Invalidate()
        ElseIf Me.Capture AndAlso e.Button = MouseButtons.Left AndAlso active IsNot Nothing Then
            Dim point = Map(e.Location)
            If Tool = "Move" Then
                For index = 0 To active.Points.Count - 1
                    ' Shifts every point by the movement since lastPoint, which is updated after
                    ' the loop.
                    active.Points(index) = New PointF(active.Points(index).X + point.X - lastPoint.X, active.Points(index).Y + point.Y - lastPoint.Y)
                Next
            ElseIf Tool = "Pen" Then
                active.Points.Add(point)
            Else : active.Points(active.Points.Count - 1) = point
            End If
            lastPoint = point
            Me.Invalidate()
        End If
    End Sub
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If panning Then
            panning = False : Me.Capture = False
        ElseIf Me.Capture Then
            If Tool = "Crop" Then
                Dim point = Map(e.Location)
                ' A crop is applied only if the drag covers more than 0.02 on both axes. It is
                ' stored from the smaller corner with a positive size.
                If Math.Abs(point.X - cropStart.X) > 0.02 AndAlso Math.Abs(point.Y - cropStart.Y) > 0.02 Then Edits.Crop = New RectangleF(Math.Min(cropStart.X, point.X), Math.Min(cropStart.Y, point.Y), Math.Abs(point.X - cropStart.X), Math.Abs(point.Y - cropStart.Y))
            End If
            ' Changed is raised on every captured release, whether or not anything changed.
            Me.Capture = False : active = Nothing : RaiseEvent Changed(Me, EventArgs.Empty) : Me.Invalidate()
        End If
    End Sub
End Class
