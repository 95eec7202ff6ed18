' Makes DevExpress text editors select all their text when they gain focus, and keeps that
' selection through the first click, while a drag or a later plain click places the caret
' normally. AttachTree walks a control tree and hooks every TextEdit in it, including controls
' added later. Attach hooks the editor's own events and its inner TextBoxBase surfaces. The
' per-editor ClickState is shared by all these handlers. Enter sets Pending and selects
' everything, the first mouse-up re-selects all after the click's own caret placement, and Leave
' or a drag clears Pending.
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraEditors

Public NotInheritable Class SilaManufacturingInputSelection
    ''' <summary>
    ''' Pending means focus arrived and the first click has not been handled yet.
    ''' SelectingFirstClick means a deferred SelectAll is queued. Dragging means the left button
    ''' moved past the drag threshold.
    ''' </summary>
    Private NotInheritable Class ClickState
        Public Pending As Boolean
        Public SelectingFirstClick As Boolean
        Public Dragging As Boolean
    End Class

    ''' <summary>
    ''' Weak tables attach data without keeping controls alive. Trees and InputSurfaces only mark
    ''' controls already hooked, so handlers are never added twice.
    ''' </summary>
    Private Shared ReadOnly States As New ConditionalWeakTable(Of TextEdit, ClickState)
    Private Shared ReadOnly Trees As New ConditionalWeakTable(Of Control, Object)
    Private Shared ReadOnly InputSurfaces As New ConditionalWeakTable(Of Control, Object)

    Private Sub New()
    End Sub

    Public Shared Sub AttachTree(root As Control)
        Dim attached As Object = Nothing

        If root Is Nothing OrElse Trees.TryGetValue(root, attached) Then
            Return
        End If

        Trees.Add(root, New Object())

        Dim editor = TryCast(root, TextEdit)
        ' ButtonEdit derives from TextEdit and is deliberately left out here.
        If editor IsNot Nothing AndAlso Not TypeOf editor Is ButtonEdit Then
            Attach(editor)
        End If

        For Each child As Control In root.Controls
            AttachTree(child)
        Next

        ' New children are walked too; a child re-added later is skipped by the Trees check.
        AddHandler root.ControlAdded, Sub(sender, e) AttachTree(e.Control)
    End Sub

    Public Shared Sub Attach(editor As TextEdit)
        ' An existing state entry means the handlers are already attached.
        If editor Is Nothing OrElse States.TryGetValue(editor, Nothing) Then
            Return
        End If

        States.Add(editor, New ClickState())
        AddHandler editor.Enter, AddressOf EnterEditor
        AddHandler editor.Leave, AddressOf LeaveEditor
        AddHandler editor.MouseUp, AddressOf MouseUpEditor

        For Each child As Control In editor.Controls
            AttachInputSurface(editor, child)
        Next

        ' Inner edit surfaces may be created after attachment, so ControlAdded catches them.
        AddHandler editor.ControlAdded, Sub(sender, e) AttachInputSurface(editor, e.Control)
    End Sub

    Private Shared Sub AttachInputSurface(editor As TextEdit, surface As Control)
        ' Only TextBoxBase surfaces are hooked, because the click handler maps positions to
        ' character indexes.
        If TypeOf surface IsNot TextBoxBase OrElse InputSurfaces.TryGetValue(surface, Nothing) Then
            Return
        End If

        InputSurfaces.Add(surface, New Object())

        ' The press point is captured per surface and shared by its MouseDown and MouseMove
        ' handlers.
        Dim start As Point

        AddHandler surface.MouseDown, Sub(sender, e)
                                          If e.Button <> MouseButtons.Left Then
                                              Return
                                          End If

                                          start = e.Location
                                          States.GetValue(editor, Function(key As TextEdit) New ClickState()).Dragging = False
                                      End Sub

        AddHandler surface.MouseMove, Sub(sender, e)
                                          If e.Button <> MouseButtons.Left Then
                                              Return
                                          End If

                                          Dim dragSize As Size = SystemInformation.DragSize
                                          ' The threshold is half the system drag size in either
                                          ' axis. For example, a 4x4 drag size turns into a drag
                                          ' once the pointer moves more than 2 pixels.
                                          If Math.Abs(e.X - start.X) > dragSize.Width \ 2 OrElse
                                             Math.Abs(e.Y - start.Y) > dragSize.Height \ 2 Then
                                              States.GetValue(editor, Function(key As TextEdit) New ClickState()).Dragging = True
                                          End If
                                      End Sub

        AddHandler surface.MouseUp, Sub(sender, e)
                                        If e.Button <> MouseButtons.Left Then
                                            Return
                                        End If

                                        Dim state As ClickState = States.GetValue(editor, Function(key As TextEdit) New ClickState())
                                        ' A drag drops the pending first click so the user's
                                        ' dragged selection survives.
                                        If state.Dragging Then
                                            state.Pending = False
                                        ElseIf state.Pending OrElse state.SelectingFirstClick Then
                                            CompleteFirstClick(editor)
                                        ElseIf e.Clicks = 1 AndAlso Control.ModifierKeys = Keys.None AndAlso CanSelect(editor) Then
                                            Dim selectionStart As Integer = CType(surface, TextBoxBase).GetCharIndexFromPosition(e.Location)
                                            ' BeginInvoke runs the caret change after the
                                            ' control's own mouse handling, so it is not
                                            ' overwritten.
                                            editor.BeginInvoke(New MethodInvoker(Sub()
                                                                                      If CanSelect(editor) AndAlso editor.ContainsFocus Then
                                                                                          editor.SelectionStart = Math.Min(selectionStart, editor.Text.Length)
                                                                                          editor.SelectionLength = 0
                                                                                      End If
                                                                                  End Sub))
                                        End If
                                    End Sub
    End Sub

    ''' <summary>
    ''' Editors outside an attached tree get attached here. Disabled, read-only or disposed editors
    ''' are left untouched.
    ''' </summary>
    Public Shared Sub SelectInitialText(editor As TextEdit)
        If CanSelect(editor) Then
            Attach(editor)
            States.GetValue(editor, Function(key As TextEdit) New ClickState()).Pending = True
            editor.SelectAll()
        End If
    End Sub

    Public Shared Sub CompleteFirstClick(editor As TextEdit)
        Dim state As ClickState = Nothing
        If CanSelect(editor) AndAlso States.TryGetValue(editor, state) AndAlso state.Pending Then
            state.Pending = False
            If Not state.Dragging Then
                state.SelectingFirstClick = True
                ' The deferred SelectAll runs after the click has placed the caret.
                editor.BeginInvoke(New MethodInvoker(Sub()
                                                          ' Conditions are rechecked because the editor or
                                                          ' drag state may change before the posted call runs.
                                                          ' The flag is cleared either way, so later clicks
                                                          ' are not treated as first clicks.
                                                          If CanSelect(editor) AndAlso Not state.Dragging Then
                                                              editor.SelectAll()
                                                          End If
                                                          state.SelectingFirstClick = False
                                                      End Sub))
            End If
        End If
    End Sub

    Private Shared Function CanSelect(editor As TextEdit) As Boolean
        Return editor IsNot Nothing AndAlso Not editor.IsDisposed AndAlso editor.Enabled AndAlso Not editor.Properties.ReadOnly
    End Function

    Private Shared Sub EnterEditor(sender As Object, e As EventArgs)
        SelectInitialText(TryCast(sender, TextEdit))
    End Sub

    ''' <summary>
    ''' Losing focus without a click clears Pending, so the next focus starts fresh.
    ''' </summary>
    Private Shared Sub LeaveEditor(sender As Object, e As EventArgs)
        Dim editor As TextEdit = TryCast(sender, TextEdit)
        Dim state As ClickState = Nothing
        If editor IsNot Nothing AndAlso States.TryGetValue(editor, state) Then
            state.Pending = False
        End If
    End Sub

    Private Shared Sub MouseUpEditor(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            CompleteFirstClick(TryCast(sender, TextEdit))
        End If
    End Sub
End Class
