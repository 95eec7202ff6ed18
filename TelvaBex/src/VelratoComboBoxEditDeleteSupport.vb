' Lets an editor's button handler leave a short-lived mark so that a later click or mouse-down on
' the same editor can recognise it and swallow it. Marks are kept per control in one shared
' dictionary under a lock, and each expires one second after it is set. Mark must run before
' Consume. A successful Consume removes the mark, so each mark can be used only once.
' ConsumeDeleteButtonClick also treats the pointer resting over a Delete button as a click that is
' already marked.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.ViewInfo

Public Module VelratoComboBoxEditDeleteSupport

    ''' <summary>
    ''' Holds one expiry time (UTC) per editor control. A new mark overwrites the old one, and a
    ''' stale entry stays here until a later Mark or Consume prunes it.
    ''' </summary>
    Private ReadOnly PendingEditorButtonClicks As New Dictionary(Of Control, DateTime)()
    Private ReadOnly PendingLock As New Object()
    ''' <summary>
    ''' This is the window for every editor button, not only Delete, because MarkDeleteButtonClick
    ''' goes through the same path.
    ''' </summary>
    Private ReadOnly DeleteClickWindow As TimeSpan = TimeSpan.FromSeconds(1)

    Public Function IsDeleteButton(e As ButtonPressedEventArgs) As Boolean
        Return e IsNot Nothing AndAlso e.Button IsNot Nothing AndAlso e.Button.Kind = ButtonPredefines.Delete
    End Function

    Public Sub MarkDeleteButtonClick(editor As Object)
        MarkEditorButtonClick(editor)
    End Sub

    Public Sub MarkEditorButtonClick(editor As Object)
        Dim editorControl = TryCast(editor, Control)
        ' Editors that are not Controls are never recorded, so ConsumeEditorButtonClick always
        ' returns False for them.
        If editorControl Is Nothing Then Return
        SyncLock PendingLock
            Dim currentTime = DateTime.UtcNow
            RemoveExpiredEditorButtonClicks(currentTime)
            ' Example: a mark set at 10:00:00.2 expires at 10:00:01.2. A consume at 10:00:00.9
            ' returns True, and one at 10:00:01.5 finds the entry already pruned and returns
            ' False.
            PendingEditorButtonClicks(editorControl) = currentTime.Add(DeleteClickWindow)
        End SyncLock
    End Sub

    Public Function ConsumeDeleteButtonClick(editor As Object) As Boolean
        ' The hover check comes first. A press over the Delete button counts even without a mark,
        ' and in that case any pending mark is left in place.
        If IsMouseOverDeleteButton(editor) Then
            Return True
        End If
        Return ConsumeEditorButtonClick(editor)
    End Function

    Public Function ConsumeEditorButtonClick(editor As Object) As Boolean
        Dim editorControl = TryCast(editor, Control)
        If editorControl Is Nothing Then Return False

        Dim currentTime = DateTime.UtcNow
        SyncLock PendingLock
            RemoveExpiredEditorButtonClicks(currentTime)

            Dim expiresAt As DateTime
            If PendingEditorButtonClicks.TryGetValue(editorControl, expiresAt) Then
                ' The entry is removed before returning, which makes the mark single-use.
                PendingEditorButtonClicks.Remove(editorControl)
                ' Expired entries were just pruned using the same currentTime, so any entry still
                ' found here gives True.
                Return expiresAt >= currentTime
            End If
        End SyncLock

        Return False
    End Function

    Public Function IsEditorButtonAtPoint(editor As Object, point As Point, buttonKind As ButtonPredefines) As Boolean
        Dim edit = TryCast(editor, BaseEdit)
        If edit Is Nothing OrElse edit.IsDisposed Then Return False

        Dim viewInfo = TryCast(edit.GetViewInfo(), ButtonEditViewInfo)
        ' The point must be in client coordinates. Points outside the editor are rejected before
        ' any button is hit-tested.
        If viewInfo Is Nothing OrElse Not edit.ClientRectangle.Contains(point) Then Return False

        ' Right-side and left-side buttons use the same test, and the first button that matches
        ' both the kind and the bounds wins.
        For Each item As EditorButtonObjectInfoArgs In viewInfo.RightButtons
            If item IsNot Nothing AndAlso item.Button IsNot Nothing AndAlso item.Button.Kind = buttonKind AndAlso item.Bounds.Contains(point) Then
                Return True
            End If
        Next

        For Each item As EditorButtonObjectInfoArgs In viewInfo.LeftButtons
            If item IsNot Nothing AndAlso item.Button IsNot Nothing AndAlso item.Button.Kind = buttonKind AndAlso item.Bounds.Contains(point) Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Function IsMouseOverDeleteButton(editor As Object) As Boolean
        Dim edit = TryCast(editor, BaseEdit)
        If edit Is Nothing Then Return False
        ' Control.MousePosition is in screen coordinates, so it is converted to the editor's
        ' client coordinates before hit-testing.
        Return IsEditorButtonAtPoint(edit, edit.PointToClient(Control.MousePosition), ButtonPredefines.Delete)
    End Function

    Private Sub RemoveExpiredEditorButtonClicks(now As DateTime)
        ' The expired keys are collected first, because removing entries while enumerating the
        ' Dictionary would throw.
        Dim expired As New List(Of Control)()
        For Each item In PendingEditorButtonClicks
            If item.Value < now Then expired.Add(item.Key)
        Next
        For Each expiredControl In expired
            PendingEditorButtonClicks.Remove(expiredControl)
        Next
    End Sub

End Module
