' Handles the scanner form's review edits: saving edited versions of archive files as revisions,
' and flushing pending revisions and note drafts before the form closes. EditArchiveFile checks
' permission, opens the editor on a copy of the original, and stores the result in
' pendingRevisions. CommitRevisionAsync saves a draft and removes it from pendingRevisions only on
' success. A draft that fails or conflicts stays pending, so a later Edit click or
' SaveReviewDraftsAndClose retries it.
Imports System.IO
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmScanner
    Inherits XtraForm

    Private Async Sub SaveReviewDraftsAndClose()
        Try
            ' ToList copies the values because CommitRevisionAsync removes entries from
            ' pendingRevisions while this loop runs.
            For Each pending In pendingRevisions.Values.ToList()
                Await CommitRevisionAsync(pending)
                ' CommitRevisionAsync catches its own errors, so a draft still present here means
                ' its save failed or conflicted; returning skips Close, leaving its status notice
                ' on screen.
                If pendingRevisions.ContainsKey(pending.Entry.IDNumber) Then Return
            Next
            RememberNoteDraft()
            noteBusy = True
            For Each pendingNote In noteDrafts.ToList()
                Dim note = pendingNote
                Await Task.Run(Sub() SaveNote(note.Key, note.Value))
                ' A note draft is removed only after its save finishes, so an exception leaves the
                ' unsaved notes queued.
                noteDrafts.Remove(note.Key)
                If reviewFile = note.Key Then NoteInput.Text = ""
            Next
        Catch ex As Exception
            ShowError(ex)
            Return
        Finally
            ' Runs on the early Returns and on errors too, but Close is reached only when every
            ' revision and note was saved.
            noteBusy = False
        End Try
        Close()
    End Sub
    Private Async Sub EditArchiveFile(ByVal sender As Object, ByVal e As EventArgs) Handles WorkspaceEdit.Click
        If busy OrElse scanning OrElse Not reviewReady OrElse currentEntry Is Nothing Then Return
        Dim original = currentEntry
        ' Revisions are keyed by IDNumber, so an entry without a positive ID has nothing to attach
        ' a revision to.
        If original.IDNumber <= 0 Then ArchiveStatus.Text = "احفظ الملف أولًا قبل إنشاء إصدار تحرير." : Return
        Try
            EnsureContext(True)
            Using connection As New SqlConnection(archiveStore.ConnectionStringForReview)
                connection.Open()
                Using transaction = connection.BeginTransaction()
                    ' If AuthorizeReview throws, the transaction is disposed without Commit and
                    ' the catch shows the error.
                    AuthorizeReview(connection, transaction, "Edit")
                    transaction.Commit()
                End Using
            End Using
            ' An existing draft for this entry is saved again instead of opening the editor a
            ' second time.
            If pendingRevisions.ContainsKey(original.IDNumber) Then
                Await CommitRevisionAsync(pendingRevisions(original.IDNumber))
                Return
            End If
            Dim extension = original.FileType.ToLowerInvariant()
            If Not {".jpg", ".jpeg", ".png", ".bmp", ".tif", ".tiff", ".pdf"}.Contains(extension) Then Throw New NotSupportedException("التحرير متاح للصور وPDF. يمكنك فتح هذا الملف خارجيًا.")
            Dim revisions As DataTable = Await Task.Run(Function() reviewStore.ReadRevisions(original.IDNumber))
            Dim note As String = ""
            ResolveRevision(original, RevisionChoice(original, revisions), revisions, note)
            Dim sourceCopy As String = Await Task.Run(Function() MaterializeOriginal(original))
            ' PDF stays .pdf, .tif and .tiff become .tif, and any other image becomes .png; for
            ' example "scan.jpeg" gives "scan.png".
            Dim targetName = Path.GetFileNameWithoutExtension(original.FileName) & If(extension = ".pdf", ".pdf", If(extension = ".tif" OrElse extension = ".tiff", ".tif", ".png"))
            Using editor As New FrmArchiveEditor(sourceCopy, staging.NewPath(targetName), note)
                If editor.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim draft As New PendingArchiveRevision With {
                    .Entry = original,
                    .Parent = If(revisions.Rows.Count = 0, Guid.Empty, CType(revisions.Rows(0)("RevisionID"), Guid)),
                    .Path = editor.OutputPath,
                    .Name = targetName,
                    .Recipe = editor.Recipe.Serialize(),
                    .Description = editor.EditDescription.Text.Trim()
                }
                ' The draft is stored before saving, so a failed commit leaves it to be retried.
                pendingRevisions(original.IDNumber) = draft
                Await CommitRevisionAsync(draft)
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Async Function CommitRevisionAsync(ByVal draft As PendingArchiveRevision) As Task
        Dim original = draft.Entry
        busy = True
        ApplyAvailability()
        Dim notice = ""
        Dim conflict = False
        Dim saved = False
        Try
            ' The size limit applies only when serviceArchiveEnabled; the exception is caught
            ' below and reported with the draft still pending.
            If serviceArchiveEnabled AndAlso New FileInfo(draft.Path).Length > 52428800 Then Throw New IOException("الإصدار الناتج يتجاوز حد حجم الأرشيف؛ لم يتم تغيير الأصل.")
            Await Task.Run(Sub() reviewStore.SaveRevision(original.IDNumber, draft.Request, draft.Parent, draft.Path, draft.Name, draft.Recipe, draft.Description))
            selectedRevisions(original.IDNumber) = draft.Request
            pendingRevisions.Remove(original.IDNumber)
            saved = True
            notice = "حُفظ الإصدار الجديد — " & draft.Description
            Dim reloaded As New SilaArchiveEntry With {.IDNumber = original.IDNumber, .FileName = draft.Name, .LocalPath = draft.Path}
            Dim prepareList As New List(Of SilaArchiveEntry) From {reloaded}
            Using prepareDialog As New FrmArchivePrepareBatch(prepareList)
                If prepareDialog.ShowDialog(Me) = DialogResult.OK Then Await QueuePreparationAsync(reloaded, draft.Request)
            End Using
            ' Preparation problems are added to the success notice; the saved revision itself is
            ' kept.
            If reloaded.PreparationError.Length > 0 Then notice &= vbCrLf & reloaded.PreparationError
        Catch ex As DBConcurrencyException
            conflict = True
        Catch ex As Exception
            ' With saved True, the failure came after the revision was stored, so the save notice
            ' is kept and the error appended.
            notice = If(saved, notice & vbCrLf & ex.Message, "لم يُؤكد حفظ الإصدار؛ المسودة باقية لإعادة المحاولة بزر تحرير. " & ex.Message)
        Finally
            busy = False
            ApplyAvailability()
        End Try
        ' The conflict prompt runs after Finally, so busy has already been cleared when the
        ' message box appears.
        If conflict Then
            Dim latest As DataTable = Await Task.Run(Function() reviewStore.ReadRevisions(original.IDNumber))
            If XtraMessageBox.Show("حُفظ إصدار أحدث. مسودتك باقية. هل تريد جعل مسودتك إصدارًا جديدًا بعد الإصدار الأحدث؟ يمكنك اختيار لا لمراجعة المقارنة أولًا.", "تعارض الإصدارات", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                draft.Parent = If(latest.Rows.Count = 0, Guid.Empty, CType(latest.Rows(0)("RevisionID"), Guid))
                ' Choosing Yes rebases the draft on the first revision row and gives it a new
                ' Request ID, so the next Edit click saves it as a new version.
                draft.Request = Guid.NewGuid()
                notice = "تم تحديث أساس الحفظ. اضغط تحرير لإعادة حفظ المسودة."
            Else
                notice = "مسودة التحرير باقية؛ راجع الإصدار الأحدث من الإصدارات والمقارنة."
            End If
        End If
        Await PreviewAsync(draft.Entry)
        ' An empty notice leaves the existing status text in place.
        If notice <> "" Then ArchiveStatus.Text = notice
    End Function

End Class
