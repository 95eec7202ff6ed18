''' <summary>
''' Registers itself as an application-wide message filter that takes over mouse-wheel scrolling for
''' a DevExpress scrollable owner while the pointer is over the root control. Wheel messages aimed
''' at the root, the owner or any descendant are consumed and turned into a clamped vertical offset
''' through ApplyOffset, except over the WheelPassThrough control or while an unrelated form is
''' active. RestoreOffset sets an offset now and again after queued messages, and _restoreVersion,
''' bumped by every wheel step and restore, cancels stale deferred re-applies. The filter stays
''' registered until Dispose is called.
''' </summary>
Friend NotInheritable Class VelratoWorkspaceHomeScrollCoordinator
    Implements IMessageFilter, IDisposable

    Private Const WmMouseWheel As Integer = &H20A
    Private Const WheelDelta As Integer = 120

    Private ReadOnly _root As Control
    Private ReadOnly _owner As DevExpress.XtraEditors.XtraScrollableControl
    Private _disposed As Boolean
    Private _restoreVersion As Integer

    Friend Property WheelPassThrough As Control

    Friend Sub New(root As Control, owner As DevExpress.XtraEditors.XtraScrollableControl)
        _root = root
        _owner = owner
        Application.AddMessageFilter(Me)
    End Sub

    Friend ReadOnly Property CurrentOffset As Integer
        Get
            If _owner Is Nothing OrElse _owner.IsDisposed Then Return 0
            Return Math.Max(0, -_owner.AutoScrollPosition.Y)
        End Get
    End Property

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If _disposed OrElse m.Msg <> WmMouseWheel Then Return False
        If _root Is Nothing OrElse _root.IsDisposed OrElse Not _root.Visible Then Return False
        If _owner Is Nothing OrElse _owner.IsDisposed OrElse Not _owner.Visible Then Return False

        Dim rootScreen = _root.RectangleToScreen(_root.ClientRectangle)
        If Not rootScreen.Contains(Control.MousePosition) Then Return False

        Dim passThrough = WheelPassThrough
        If passThrough IsNot Nothing AndAlso Not passThrough.IsDisposed AndAlso passThrough.Visible Then
            Dim passThroughScreen = passThrough.RectangleToScreen(passThrough.ClientRectangle)
            If passThroughScreen.Contains(Control.MousePosition) Then Return False
        End If

        Dim handledControl = Control.FromHandle(m.HWnd)
        If handledControl Is Nothing OrElse (Not ReferenceEquals(handledControl, _root) AndAlso
                                             Not ReferenceEquals(handledControl, _owner) AndAlso
                                             Not _root.Contains(handledControl)) Then
            Return False
        End If

        Dim ownerForm = _root.FindForm()
        Dim activeForm = Form.ActiveForm
        If activeForm IsNot Nothing AndAlso ownerForm IsNot Nothing AndAlso
           Not ReferenceEquals(activeForm, ownerForm) AndAlso Not ReferenceEquals(activeForm, ownerForm.MdiParent) Then
            Return False
        End If

        ' The wheel distance is the signed high word of WParam: a high word of 0xFF88 (65416)
        ' becomes -120, one notch toward the user.
        Dim delta = CInt((m.WParam.ToInt64() >> 16) And &HFFFF)
        If delta >= 32768 Then delta -= 65536
        ' Returning True consumes the message, so the control under the pointer does not also
        ' scroll on its own.
        If delta = 0 Then Return True

        _restoreVersion += 1

        Dim wheelScrollLines = SystemInformation.MouseWheelScrollLines
        If wheelScrollLines = 0 Then Return True
        ' A negative setting means one screen per notch, giving the viewport height less 48;
        ' otherwise, with 3 lines, 3 × 22 = 66 pixels per notch.
        Dim lineHeight = If(wheelScrollLines < 0, Math.Max(48, _owner.ClientSize.Height - 48), Math.Max(24, wheelScrollLines * 22))
        Dim scrollDelta = Math.Max(1, CInt((Math.Abs(delta) / WheelDelta) * lineHeight))
        ' A negative delta, toward the user, increases the offset and moves further down the
        ' content.
        Dim targetOffset = CurrentOffset + If(delta < 0, scrollDelta, -scrollDelta)

        ApplyOffset(targetOffset)
        Return True
    End Function

    Friend Sub RestoreOffset(offset As Integer)
        If _disposed OrElse _owner Is Nothing OrElse _owner.IsDisposed Then Return

        _restoreVersion += 1
        Dim version = _restoreVersion
        ApplyOffset(offset)
        If _owner.IsHandleCreated Then
            Try
                ' Re-applies after pending layout work, unless a newer wheel step or restore has
                ' happened since.
                _owner.BeginInvoke(CType(Sub()
                                         If _disposed OrElse version <> _restoreVersion OrElse _owner.IsDisposed Then Return
                                         ApplyOffset(offset)
                                     End Sub, MethodInvoker))
            Catch ex As InvalidOperationException
            End Try
        End If
    End Sub

    Private Sub ApplyOffset(offset As Integer)
        If _owner Is Nothing OrElse _owner.IsDisposed Then Return

        Dim viewportHeight = _owner.ClientSize.Height
        Dim contentHeight = Math.Max(_owner.DisplayRectangle.Height, _owner.AutoScrollMinSize.Height)
        Dim maxOffset = Math.Max(0, contentHeight - viewportHeight)
        ' For content 1000 high in a 400 viewport the range is 0 to 600, so a request of 700 lands
        ' at 600.
        Dim requestedOffset = Math.Max(0, Math.Min(offset, maxOffset))
        _owner.AutoScrollPosition = New Point(0, requestedOffset)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True
        Application.RemoveMessageFilter(Me)
    End Sub
End Class
