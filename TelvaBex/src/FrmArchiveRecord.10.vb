' Handles the review side of an archive record form: saving review notes, preparing reply,
' correction or hide actions on the focused note, showing a note's history, and creating edited
' revisions of image and PDF files. The shared flag noteBusy blocks note actions while a save
' runs. reviewFile selects the file whose notes are read and written. ReviewAction fills the
' note-action fields and relabels the save button; SaveReviewNote then saves the input and resets
' those fields. Closing commits pending revisions first, then saved note drafts, and the form
' closes only if every step succeeds.
Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveRecord
    Inherits XtraForm
#Region "Revision Review"

    Private Async Sub SaveReviewNote(sender As Object, e As EventArgs) Handles NoteSave.Click
        ' Blank input and a save already in progress are ignored, so a double click cannot submit
        ' twice.
        If noteBusy OrElse Not reviewReady OrElse String.IsNullOrWhiteSpace(NoteInput.Text) Then Return
        noteBusy = True
        NoteSave.Enabled = False
        ' File id and trimmed text are captured before the await, so changes to reviewFile or the
        ' input during the background save do not alter what is saved.
        Dim fileId = reviewFile
        Dim body = NoteInput.Text.Trim()
        NoteInput.Enabled = False
        Dim saved = False
        Try
            Await Task.Run(Sub() SaveNote(fileId, body))
            ' Input is cleared and the draft dropped only on success, so a failed save keeps the
            ' typed text for a retry.
            NoteInput.Text = ""
            noteDrafts.Remove(fileId)
            ResetNoteAction()
            saved = True
        Catch ex As Exception
            ShowError(ex)
        Finally
            noteBusy = False
            NoteSave.Enabled = True
            NoteInput.Enabled = True
        End Try
        ' The reload runs outside the Try, after the controls are re-enabled.
        If saved Then Await LoadReviewAsync()
    End Sub

    Private Async Sub ReviewAction(sender As Object, e As EventArgs) Handles NoteReply.Click,
                                                                            NoteCorrect.Click,
                                                                            NoteHide.Click,
                                                                            NoteHistory.Click
        Dim row = NotesView.GetFocusedDataRow()
        If row Is Nothing OrElse noteBusy Then Return
        If sender Is NoteHistory Then
            Try
                ' Rows sharing the focused NoteID and having a non-null Body are joined with blank
                ' lines between them.
                Dim table = Await Task.Run(Function() reviewStore.ReadNotes(reviewFile, True))
                Dim text = String.Join(Environment.NewLine & Environment.NewLine,
                                       table.AsEnumerable().Where(Function(x) Equals(x("NoteID"), row("NoteID")) AndAlso Not x.IsNull("Body")).Select(Function(x) CStr(x("Body"))))
                XtraMessageBox.Show(text, "تاريخ الملاحظة", MessageBoxButtons.OK)
            Catch ex As Exception
                ShowError(ex)
            End Try
            Return
        End If

        ' Reset first so fields from an earlier reply or correction do not carry over.
        ResetNoteAction()
        If sender Is NoteReply Then
            noteReplyId = CType(row("NoteID"), Guid)
            NoteInput.Text = ""
            NoteSave.Text = "حفظ الرد"
        Else
            noteIdentity = CType(row("NoteID"), Guid)
            ' Guid.Empty marks a note that is not a reply.
            noteReplyId = If(row.IsNull("ReplyTo"), Guid.Empty, CType(row("ReplyTo"), Guid))
            noteSequence = CLng(row("Sequence"))
            noteOperation = If(sender Is NoteHide, "Hide", "Edit")
            ' Hide starts with empty input rather than the note's body.
            NoteInput.Text = If(sender Is NoteHide, "", CStr(row("Body")))
            NoteSave.Text = If(sender Is NoteHide, "حفظ سبب الإخفاء", "حفظ التصحيح")
        End If
        NoteInput.Focus()
    End Sub

    Private Async Sub SaveReviewDraftsAndClose()
        ' The values are copied because committing can change pendingRevisions; an entry still
        ' present after its commit means it failed, so closing stops.
        For Each draft In pendingRevisions.Values.ToList()
            Await CommitRevisionAsync(draft)
            If pendingRevisions.ContainsKey(draft.Entry.IDNumber) Then Return
        Next
        RememberNoteDraft()
        noteBusy = True
        Try
            Try
                ' The loop works on a snapshot because it removes entries; the first failure shows
                ' the error and skips Close, keeping the remaining drafts.
                For Each draft In noteDrafts.ToList()
                    Dim note = draft.Value
                    Await Task.Run(Sub() SaveNote(draft.Key, note))
                    noteDrafts.Remove(draft.Key)
                    If reviewFile = draft.Key Then NoteInput.Text = ""
                Next
            Catch ex As Exception
                ShowError(ex)
                Return
            End Try
        Finally
            noteBusy = False
        End Try
        Close()
    End Sub

    Private Async Sub EditArchiveFile(sender As Object, e As EventArgs) Handles MenuEdit.ItemClick
        If busy OrElse scanning OrElse Not reviewReady OrElse currentEntry Is Nothing Then Return
        Dim entry = currentEntry
        ' An entry with IDNumber zero or below is not yet saved, so it cannot have revisions.
        If entry.IDNumber <= 0 Then
            StatusLabel.Text = "احفظ الملف أولًا قبل إنشاء إصدار تحرير."
            Return
        End If
        Try
            EnsureContext(True)
            Using connection As New SqlConnection(archiveStore.ConnectionStringForReview)
                connection.Open()
                ' If AuthorizeReview throws, the transaction is disposed uncommitted and the
                ' editor never opens.
                Using transaction = connection.BeginTransaction()
                    AuthorizeReview(connection, transaction, "Edit")
                    transaction.Commit()
                End Using
            End Using
            ' An existing pending revision is retried instead of opening the editor again.
            If pendingRevisions.ContainsKey(entry.IDNumber) Then
                Await CommitRevisionAsync(pendingRevisions(entry.IDNumber))
                Return
            End If

            Dim extension = entry.FileType.ToLowerInvariant()
            If Not {".jpg", ".jpeg", ".png", ".bmp", ".tif", ".tiff", ".pdf"}.Contains(extension) Then _
                Throw New NotSupportedException("التحرير متاح للصور وPDF. يمكنك فتح هذا الملف خارجيًا.")
            Dim revisionTable = Await Task.Run(Function() reviewStore.ReadRevisions(entry.IDNumber))
            Dim base = ""
            ResolveRevision(entry, RevisionChoice(entry, revisionTable), revisionTable, base)
            Dim baseFile = Await Task.Run(Function() MaterializeOriginal(entry))
            ' PDF stays .pdf, .tif and .tiff become .tif, and other images become .png; for
            ' example scan.jpeg gives scan.png.
            Dim name = Path.GetFileNameWithoutExtension(entry.FileName) & If(extension = ".pdf", ".pdf", If(extension = ".tif" OrElse extension = ".tiff", ".tif", ".png"))
            Using editor As New FrmArchiveEditor(baseFile, staging.NewPath(name), base)
                If editor.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim draft = New PendingArchiveRevision With {
                    .Entry = entry,
                    .Parent = If(revisionTable.Rows.Count = 0, Guid.Empty, CType(revisionTable.Rows(0)("RevisionID"), Guid)),
                    .Path = editor.OutputPath,
                    .Name = name,
                    .Recipe = editor.Recipe.Serialize(),
                    .Description = editor.EditDescription.Text.Trim()
                }
                ' The draft is stored before committing, so a failed commit leaves it pending for
                ' a later edit or close.
                pendingRevisions(entry.IDNumber) = draft
                Await CommitRevisionAsync(draft)
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

#End Region

End Class
