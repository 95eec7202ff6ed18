''' <summary>
''' Records which single editor object owns an in-progress gesture; beginning replaces any owner,
''' and only that same non-Nothing reference can test or end it.
''' </summary>
Public NotInheritable Class FrmItemMasterEmbeddedButtonGesture
    Private _activeEditor As Object

    Public Sub BeginGesture(editor As Object)
        _activeEditor = editor
    End Sub

    Public Function IsGestureActive(editor As Object) As Boolean
        Return editor IsNot Nothing AndAlso ReferenceEquals(_activeEditor, editor)
    End Function

    Public Sub EndGesture(editor As Object)
        If IsGestureActive(editor) Then _activeEditor = Nothing
    End Sub
End Class
