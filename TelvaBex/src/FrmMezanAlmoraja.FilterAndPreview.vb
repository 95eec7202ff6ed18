Partial Public Class FrmMezanAlmoraja

    ' A grid filter set by the user on the leaf rows becomes the result's leaf filter; the
    ' rebinding in ApplyMode raises this event too, while _binding is set.
    Private Sub LeafFilterChanged(sender As Object, e As EventArgs)
        If _binding OrElse _snapshot Is Nothing OrElse CurrentMode() = VelratoTrialBalanceDisplayMode.Grouped OrElse ChFullLoadedScope.Checked Then Return
        _leafFilter = GridView1.ActiveFilterString
        _leafFilterDescription = _leafFilter
        ApplyMode()
    End Sub

    ''' <summary>
    ''' Runs the preview command named by a preview button's tooltip on the report viewer; an unknown
    ''' name does nothing.
    ''' </summary>
    Private Sub PreviewCommand(commandName As String)
        Dim command As DevExpress.XtraPrinting.PrintingSystemCommand
        Select Case commandName
            Case "تكبير +" : command = DevExpress.XtraPrinting.PrintingSystemCommand.ZoomIn
            Case "تصغير −" : command = DevExpress.XtraPrinting.PrintingSystemCommand.ZoomOut
            Case "بحث في التقرير" : command = DevExpress.XtraPrinting.PrintingSystemCommand.Find
            Case "الصفحة الأولى" : command = DevExpress.XtraPrinting.PrintingSystemCommand.ShowFirstPage
            Case "الصفحة السابقة" : command = DevExpress.XtraPrinting.PrintingSystemCommand.ShowPrevPage
            Case "الصفحة التالية" : command = DevExpress.XtraPrinting.PrintingSystemCommand.ShowNextPage
            Case "الصفحة الأخيرة" : command = DevExpress.XtraPrinting.PrintingSystemCommand.ShowLastPage
            Case Else : Return
        End Select
        PreviewViewer.ExecCommand(command)
    End Sub
End Class
