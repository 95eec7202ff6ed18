''' <summary>
''' Custom-draw handlers for a DevExpress ribbon gallery, used only through its shared members.
''' DrawIconCard paints each item as a rounded card over a faint shadow that is shifted down.
''' DrawEmptyBackground fills the gallery area with the theme control color. Both draw through
''' e.Cache.Graphics, and CreateRoundedRectangle builds the rounded outline for the shadow and the
''' card.
''' </summary>
Public NotInheritable Class SilaWorkspaceGalleryPainter
    Private Sub New()
    End Sub

    ''' <summary>
    ''' e.Handled stays False so the gallery's default drawing still runs on top of the card that
    ''' was just painted.
    ''' </summary>
    Public Shared Sub DrawIconCard(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Ribbon.GalleryItemCustomDrawEventArgs)
        If e Is Nothing OrElse e.Cache Is Nothing Then
            Return
        End If

        ' Below 12 px, the 3 px inset on each side would leave almost nothing to draw.
        If e.Bounds.Width < 12 OrElse e.Bounds.Height < 12 Then
            Return
        End If

        ' Example: bounds of 100×80 shrink to 94×74, offset 3 px in; the height then drops to 72.
        ' The shadow is the same shape moved down 2 px, so it ends exactly at the inset bottom
        ' edge.
        Dim contentBounds = System.Drawing.Rectangle.Inflate(e.Bounds, -3, -3)
        contentBounds.Height = System.Math.Max(1, contentBounds.Height - 2)
        Dim shadowBounds = contentBounds
        shadowBounds.Offset(0, 2)
        Dim graphics = e.Cache.Graphics
        ' The graphics object is shared with other drawing, so the smoothing mode is restored in
        ' Finally even if painting throws.
        Dim previousSmoothing = graphics.SmoothingMode
        graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        Try
            Using shadowPath = CreateRoundedRectangle(shadowBounds, 8)
                ' An alpha of 22 keeps the shadow mostly transparent.
                Using shadowBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(22, 31, 45, 61))
                    graphics.FillPath(shadowBrush, shadowPath)
                End Using
            End Using

            Using cardPath = CreateRoundedRectangle(contentBounds, 8)
                Using brush = New System.Drawing.SolidBrush(VelratoWorkspaceThemeHelper.WindowColor)
                    Using pen = New System.Drawing.Pen(VelratoWorkspaceThemeHelper.BorderColor)
                        graphics.FillPath(brush, cardPath)
                        graphics.DrawPath(pen, cardPath)
                    End Using
                End Using
            End Using
        Finally
            graphics.SmoothingMode = previousSmoothing
        End Try

        e.Handled = False
    End Sub

    Public Shared Sub DrawEmptyBackground(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Ribbon.GalleryCustomDrawEventArgs)
        If e Is Nothing OrElse e.Cache Is Nothing Then
            Return
        End If
        Using brush = New System.Drawing.SolidBrush(VelratoWorkspaceThemeHelper.ControlColor)
            e.Cache.Graphics.FillRectangle(brush, e.Bounds)
        End Using
    End Sub

    ''' <summary>
    ''' Builds a closed path from four 90° corner arcs, going clockwise from the top-left;
    ''' CloseFigure and the arc joins supply the straight edges. The diameter is at least 2 and at
    ''' most the shorter side. With radius 8 and a rectangle 10 px high, the diameter becomes 10 and
    ''' the ends are fully round. The caller disposes the path.
    ''' </summary>
    Private Shared Function CreateRoundedRectangle(bounds As System.Drawing.Rectangle, radius As Integer) As System.Drawing.Drawing2D.GraphicsPath
        Dim path As New System.Drawing.Drawing2D.GraphicsPath()
        Dim diameter As Integer = System.Math.Max(2, radius * 2)
        diameter = System.Math.Min(diameter, System.Math.Min(bounds.Width, bounds.Height))
        Dim arc = New System.Drawing.Rectangle(bounds.X, bounds.Y, diameter, diameter)
        path.AddArc(arc, 180, 90)
        arc.X = bounds.Right - diameter
        path.AddArc(arc, 270, 90)
        arc.Y = bounds.Bottom - diameter
        path.AddArc(arc, 0, 90)
        arc.X = bounds.Left
        path.AddArc(arc, 90, 90)
        path.CloseFigure()
        Return path
    End Function
End Class
