' Busy indicator of a form: a wait cursor at once and, after a delay, a small caption window
' centred on the owner; disposing the scope closes it and restores the cursor.
Public NotInheritable Class SilaBusyIndicator

    ' The window shown for each owner (used on the UI thread only).
    Private Shared ReadOnly ShownWindows As New Dictionary(Of Form, Form)

    ''' <summary>
    ''' Sets the wait cursor at once and shows the caption window only if the work outlasts the
    ''' delay; dispose the returned scope on the UI thread to close the window and restore the
    ''' cursor.
    ''' </summary>
    Public Shared Function Begin(owner As Form, caption As String, delayMilliseconds As Integer) As IDisposable
        Return New Scope(owner, caption, delayMilliseconds)
    End Function

    Public Shared Function CenteredLocation(owner As Form, size As Size) As Point
        Dim area = owner.Bounds
        ' Integer division centres the window on the owner: an owner at Left 100 and Width 800
        ' with a 280-wide window gives x = 100 + 520 \ 2 = 360.
        Return New Point(area.Left + (area.Width - size.Width) \ 2, area.Top + (area.Height - size.Height) \ 2)
    End Function

    ''' <summary>
    ''' Only hides the window, so the owning scope's Dispose still closes and disposes it later.
    ''' </summary>
    Public Shared Sub HideFor(owner As Form)
        Dim window As Form = Nothing
        If owner IsNot Nothing AndAlso ShownWindows.TryGetValue(owner, window) AndAlso Not window.IsDisposed Then window.Hide()
    End Sub

    Private NotInheritable Class Scope
        Implements IDisposable

        Private ReadOnly _owner As Form
        Private ReadOnly _caption As String
        Private ReadOnly _previousCursor As Cursor
        Private _timer As System.Windows.Forms.Timer
        Private _window As Form

        Public Sub New(owner As Form, caption As String, delayMilliseconds As Integer)
            _owner = owner
            _caption = caption
            _previousCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            ' The cursor is changed even here, but without a usable owner no timer starts, so no
            ' window ever appears.
            If owner Is Nothing OrElse owner.IsDisposed OrElse Not owner.IsHandleCreated Then Return
            ' A delay of 0 or less becomes 1 ms, since a timer interval must be positive.
            _timer = New System.Windows.Forms.Timer With {.Interval = Math.Max(1, delayMilliseconds)}
            AddHandler _timer.Tick, AddressOf ShowWindow
            _timer.Start()
        End Sub

        Private Sub ShowWindow(sender As Object, e As EventArgs)
            ' Stopping first makes the tick fire once.
            _timer.Stop()
            If _owner.IsDisposed OrElse Not _owner.Visible Then Return
            _window = New Form With {.FormBorderStyle = FormBorderStyle.FixedSingle, .ControlBox = False, .ShowInTaskbar = False,
                                     .StartPosition = FormStartPosition.Manual, .Size = New Size(280, 70), .RightToLeft = _owner.RightToLeft}
            _window.Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Text = _caption})
            _window.Location = CenteredLocation(_owner, _window.Size)
            ' A newer scope for the same owner overwrites this entry.
            ShownWindows(_owner) = _window
            _window.Show(_owner)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _timer IsNot Nothing Then
                _timer.Stop()
                _timer.Dispose()
                _timer = Nothing
            End If
            If _window IsNot Nothing Then
                Dim current As Form = Nothing
                ' The entry is removed only if it is still this window, so a newer scope's window
                ' for the same owner stays registered.
                If ShownWindows.TryGetValue(_owner, current) AndAlso current Is _window Then ShownWindows.Remove(_owner)
                _window.Close()
                _window.Dispose()
                _window = Nothing
            End If
            Cursor.Current = _previousCursor
        End Sub
    End Class

End Class
