Partial Public Class FrmScanner
    ''' <summary>
    ''' Saves a remembered note draft of file with the action and identities it was kept with.
    ''' </summary>
    Private Sub SaveNote(file As Long, draft As ArchiveNoteDraft)
        reviewStore.SaveNote(file, draft.Request, draft.Identity, draft.Reply, draft.Operation, draft.Body, draft.Sequence)
    End Sub
End Class
