Partial Public Class FrmArchiveCenter
    ''' <summary>
    ''' A new focused row in the list or the tiles refreshes the details and the preview.
    ''' </summary>
    Private Async Sub SelectChanged(sender As Object, e As EventArgs)
        Await SelectPreviewAsync()
    End Sub

    ''' <summary>
    ''' A click on a list row shows that file, also when the selection did not change.
    ''' </summary>
    Private Async Sub RowClicked(sender As Object, e As EventArgs)
        Await SelectPreviewAsync()
    End Sub

    ''' <summary>
    ''' A click on a tile shows that file, also when the selection did not change.
    ''' </summary>
    Private Async Sub ItemClicked(sender As Object, e As EventArgs)
        Await SelectPreviewAsync()
    End Sub
End Class
