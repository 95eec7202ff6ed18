Partial Public Class FrmScanner
    ''' <summary>
    ''' Saves a remembered note draft of file with the action and identities it was kept with.
    ''' </summary>
    Private Sub SaveNote(file As Long, draft As ArchiveNoteDraft)
        reviewStore.SaveNote(file, draft.Request, draft.Identity, draft.Reply, draft.Operation, draft.Body, draft.Sequence)
    End Sub

    ''' <summary>
    ''' A saved recording is a new archive file, so the archive list is read again.
    ''' </summary>
    Private Async Sub AudioPreview_RecordingSaved(sender As Object, e As EventArgs)
        Try
            Await RefreshArchiveAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
End Class
