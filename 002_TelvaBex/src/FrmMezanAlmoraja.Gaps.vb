Partial Public Class FrmMezanAlmoraja

    ' A grid filter set by the user on the leaf rows becomes the result's leaf filter; the
    ' rebinding in ApplyMode raises this event too, while _binding is set.
    Private Sub LeafFilterChanged(sender As Object, e As EventArgs)
        If _binding OrElse _snapshot Is Nothing OrElse CurrentMode() = VelratoTrialBalanceDisplayMode.Grouped OrElse ChFullLoadedScope.Checked Then Return
        _leafFilter = GridView1.ActiveFilterString
        _leafFilterDescription = _leafFilter
        ApplyMode()
    End Sub
End Class
