''' <summary>
''' Places TelvaBex modal/data forms on a normal, responsive desktop
''' rectangle on the screen of the form/button that opened them.
''' </summary>
Friend NotInheritable Class VelratoFormPlacement
    Friend Const NormalHeightShare As Double = 0.9
    Friend Const NormalWidthToHeight As Double = 1.45

    Private Sub New()
    End Sub

    Friend Shared Sub CenterOnOwner(ByVal frm As Form, ByVal owner As Form,
                                    Optional ByVal matchOwnerSize As Boolean = False)
        ' With the default matchOwnerSize, forms that already chose Manual, CenterScreen or
        ' Maximized keep their own placement. Visible or child forms are never moved.
        If frm Is Nothing OrElse frm.IsDisposed OrElse frm.Visible OrElse
           Not frm.TopLevel OrElse (Not matchOwnerSize AndAlso
                                    (frm.StartPosition = FormStartPosition.Manual OrElse
                                     frm.StartPosition = FormStartPosition.CenterScreen OrElse
                                     frm.WindowState = FormWindowState.Maximized)) Then Exit Sub
        ' A missing, disposed or minimized owner gives no usable screen, so the cursor's screen is
        ' used instead.
        Dim usableOwner = If(owner IsNot Nothing AndAlso Not owner.IsDisposed AndAlso
                             owner.WindowState <> FormWindowState.Minimized, owner, Nothing)
        Dim work = If(usableOwner Is Nothing,
                      Screen.FromPoint(Cursor.Position).WorkingArea,
                      Screen.FromControl(usableOwner).WorkingArea)
        ' Without Manual, Windows Forms would ignore the Location set below.
        frm.StartPosition = FormStartPosition.Manual
        If matchOwnerSize AndAlso usableOwner IsNot Nothing Then
            ' InitialEdit forms are maximized before ShowDialog. Mirror that
            ' visible maximized state; otherwise the form first paints at its
            ' small VB/design size and only jumps after being shown.
            If usableOwner.WindowState = FormWindowState.Maximized Then
                frm.Bounds = work
                frm.WindowState = FormWindowState.Maximized
                Exit Sub
            End If
            frm.WindowState = FormWindowState.Normal
            ' The owner's size, grown to the form's minimum size and then capped to the working
            ' area.
            frm.Size = FitTo(usableOwner.Bounds.Size, frm.MinimumSize, work)
            ' Puts the form at the owner's top-left corner, shifted only as far as needed to stay
            ' inside the working area.
            frm.Location = Clamp(usableOwner.Location, frm.Size, work)
            ' Some modal forms restore their own maximized/normal geometry
            ' immediately before ShowDialog. That repaint happens after our
            ' pre-show placement. Re-apply the same owner-aligned rectangle once
            ' the form becomes visible.
            Dim targetBounds = frm.Bounds
            Dim repaint As EventHandler = Nothing
            repaint = Sub(sender As Object, e As EventArgs)
                          ' The handler is removed on the first show, so later hide/show cycles
                          ' keep any bounds the user chose.
                          If Not frm.Visible Then Exit Sub
                          RemoveHandler frm.VisibleChanged, repaint
                          If frm.WindowState = FormWindowState.Normal AndAlso frm.Bounds <> targetBounds Then
                              frm.Bounds = targetBounds
                          End If
                      End Sub
            AddHandler frm.VisibleChanged, repaint
            Exit Sub
        End If
        Place(frm, work)

        ' Forms can resize themselves after they are created; center them
        ' once more on Load if they are still in the normal state.
        Dim handler As EventHandler = Nothing
        handler = Sub(sender As Object, e As EventArgs)
                      ' This runs once. Placement is not forced again on later loads.
                      RemoveHandler frm.Load, handler
                      If frm.WindowState = FormWindowState.Normal Then Place(frm, work)
                  End Sub
        AddHandler frm.Load, handler
    End Sub

    Private Shared Sub Place(ByVal frm As Form, ByVal work As Rectangle)
        frm.Size = FitTo(frm.Size, frm.MinimumSize, work)
        ' Integer halves keep the form inside the working area. A 1000-wide form in a 1920-wide
        ' area at Left 0 gets X 460.
        frm.Location = New Point(work.Left + (work.Width - frm.Width) \ 2,
                                 work.Top + (work.Height - frm.Height) \ 2)
    End Sub

    Friend Shared Function NormalBounds(ByVal wanted As Size, ByVal work As Rectangle) As Rectangle
        ' For a 1920x1040 area and a smaller wanted size, h is 936 and w is CInt(936*1.45)=1357.
        ' The rectangle starts at (281,52).
        Dim h = Math.Min(Math.Max(wanted.Height, CInt(work.Height * NormalHeightShare)), work.Height)
        Dim w = Math.Min(Math.Max(wanted.Width, CInt(h * NormalWidthToHeight)), work.Width)
        Return New Rectangle(work.Left + (work.Width - w) \ 2,
                             work.Top + (work.Height - h) \ 2,
                             w, h)
    End Function

    Friend Shared Function ClampedBounds(ByVal chosen As Size, ByVal design As Size, ByVal work As Rectangle) As Rectangle
        ' The design size acts as a floor, and the working area as a ceiling. A chosen width of
        ' 400 with a design width of 800 gives 800.
        Dim w = Math.Min(Math.Max(chosen.Width, Math.Min(design.Width, work.Width)), work.Width)
        Dim h = Math.Min(Math.Max(chosen.Height, Math.Min(design.Height, work.Height)), work.Height)
        Return New Rectangle(work.Left + (work.Width - w) \ 2,
                             work.Top + (work.Height - h) \ 2,
                             w, h)
    End Function

    Private Shared Function FitTo(ByVal wanted As Size, ByVal minimum As Size, ByVal work As Rectangle) As Size
        ' The minimum size wins over the wanted size, but the working area wins over both.
        Return New Size(Math.Min(Math.Max(wanted.Width, minimum.Width), work.Width),
                        Math.Min(Math.Max(wanted.Height, minimum.Height), work.Height))
    End Function

    Private Shared Function Clamp(ByVal location As Point, ByVal size As Size, ByVal work As Rectangle) As Point
        ' If the size exceeds the working area, Max pins the form to the area's left and top
        ' edges.
        Return New Point(Math.Max(work.Left, Math.Min(work.Right - size.Width, location.X)),
                         Math.Max(work.Top, Math.Min(work.Bottom - size.Height, location.Y)))
    End Function
End Class
