' Covers two features of the archive record form: sending selected archive entries to the WhatsApp
' center dialog, and the notes and review panel. Sending saves any unsaved entries first. It then
' copies each materialized file into a staging area, tags the copy as audio, image or document,
' and passes the list to the dialog. Review setup creates the review store and its schema, and
' success sets reviewReady, which every later load requires. Each load restores the draft kept for
' the chosen file, then reads notes and events on the thread pool, and drops results that a newer
' load has replaced.
Imports System.IO
Imports DevExpress.XtraEditors
Imports CalbeRo

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub SendArchiveWhatsApp(sender As Object, e As EventArgs) Handles MenuWhatsApp.ItemClick
        If busy OrElse scanning Then Return
        Dim entries = SelectedEntries()
        If entries.Count = 0 Then Return
        ' IDNumber 0 marks an entry not stored yet, so those are saved first; if saving fails, the
        ' user either keeps only entries with a positive ID or cancels the send.
        If entries.Any(Function(x) x.IDNumber = 0) Then
            If Not Await SaveEntriesAsync(entries) Then
                Select Case XtraMessageBox.Show("بعض الملفات لم تُحفظ. هل تريد استبعادها وتجهيز الملفات المحفوظة فقط؟", "إرسال المحدد", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    Case System.Windows.Forms.DialogResult.Yes
                        entries = entries.Where(Function(x) x.IDNumber > 0).ToList
                    Case Else
                        Return
                End Select
            End If
        End If
        If entries.Count = 0 Then Return
        ' busy is set before any await so a second click returns at the first guard, and Finally
        ' clears it even when an exception occurs.
        busy = True : ApplyAvailability()
        Try
            EnsureContext(False)
            DemandCenterExport()
            ' Both usings end only after ShowDialog returns, so the staged copies stay in place
            ' while the dialog is open.
            Using staging = New SilaArchiveStaging()
                Using centerDialog = New FrmWhatsAppCenter
                    Dim files = New List(Of SilaWhatsAppArchiveFile)
                    For Each entry In entries
                        Dim sourcePath = Await MaterializeAsync(entry)
                        ' An entry with a resolved revision numbered 3 turns "report.pdf" into
                        ' "report — إصدار 3.pdf"; Guid.Empty keeps the original name.
                        Dim targetPath = staging.NewPath(Path.GetFileNameWithoutExtension(sourcePath) & If(entry.ResolvedRevision <> Guid.Empty, " — إصدار " & entry.RevisionNumber.ToString, "") & Path.GetExtension(sourcePath))
                        Await Task.Run(Sub() File.Copy(sourcePath, targetPath, True))
                        ' The extension is lower-cased, so ".JPG" counts as an image; any other
                        ' extension, or none, is treated as a document.
                        Dim kind = If({".m4a", ".mp3"}.Contains(Path.GetExtension(targetPath).ToLowerInvariant), "Audio", If({".png", ".jpg", ".jpeg", ".gif", ".webp"}.Contains(Path.GetExtension(targetPath).ToLowerInvariant), "Image", "Document"))
                        ' Without a center store the key includes the document type and ID; with
                        ' one it starts with "center:" and leaves them out. Format "N" writes the
                        ' revision as 32 hex digits with no hyphens.
                        Dim key = If(centerStore Is Nothing, archiveStore.StorageKind.ToString & ":" & TempDocumentType.ToString & ":" & TempDocumentID.ToString & ":" & entry.IDNumber.ToString & ":" & entry.ResolvedRevision.ToString("N"), "center:" & archiveStore.StorageKind.ToString & ":" & entry.IDNumber.ToString & ":" & entry.ResolvedRevision.ToString("N"))
                        files.Add(New SilaWhatsAppArchiveFile(targetPath, kind, key))
                    Next
                    centerDialog.ApplyArchiveDraft(files, "مرفقات " & TempLblTitel & " — " & TempDocumentID.ToString)
                    centerDialog.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            ShowError(ex)
        Finally
            busy = False : ApplyAvailability()
        End Try
    End Sub

    Private Async Function PrepareReviewAsync() As Task
        ' The review is scoped to the service ID only when the service archive is enabled;
        ' otherwise Guid.Empty is passed.
        reviewStore = New SilaArchiveReviewStore(archiveStore.ConnectionStringForReview, TempDocumentID, TempDocumentType, MedicalClinicalSql.UserNo(), If(serviceArchiveEnabled, scopedService.MedicalServiceID, Guid.Empty), AddressOf AuthorizeReview, archiveStore.StorageKind)
        If centerStore IsNot Nothing AndAlso ArchiveSourceKey.Length > 0 Then reviewStore.ExplicitSourceKey = ArchiveSourceKey
        Try
            Await Task.Run(Sub() reviewStore.EnsureSchema())
            reviewReady = True
        Catch ex As Exception
            ' On failure the panel shows the error and saving is disabled, while the rest of the
            ' form keeps working.
            reviewReady = False
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmArchiveRecord.PrepareReviewAsync", "الأصول متاحة؛ تعذر تجهيز الملاحظات والإصدارات: " & ex.Message)
            ReviewTitle.Text = StatusLabel.Text : ReviewPanel.Visible = True : NoteSave.Enabled = False
        End Try
    End Function

    Private Async Sub ToggleReview(sender As Object, e As EventArgs) Handles MenuNotes.ItemClick
        ReviewPanel.Visible = Not ReviewPanel.Visible
        If ReviewPanel.Visible Then Await LoadReviewAsync()
    End Sub

    Friend Async Function LoadReviewAsync() As Task
        ' Each load takes the next version number and checks it after its awaits. If load 4 is
        ' still reading when load 5 starts, load 4 then sees version 5 and discards its results.
        If Not reviewReady OrElse Not ReviewPanel.Visible OrElse noteBusy Then Return
        noteLoadVersion += 1
        Dim loadVersion = noteLoadVersion
        ' The previous file's draft is stored before reviewFile changes.
        RememberNoteDraft()
        reviewFile = If(currentEntry Is Nothing, 0L, currentEntry.IDNumber)
        NotesGrid.DataSource = Nothing : EventsGrid.DataSource = Nothing
        ' An unsaved entry also has ID 0, which would clash with record-level notes, so -1 is used
        ' instead and saving is blocked.
        If currentEntry IsNot Nothing AndAlso reviewFile = 0 Then
            reviewFile = -1L
            NoteInput.Text = ""
            ReviewTitle.Text = "احفظ الملف قبل إضافة ملاحظاته"
            NoteSave.Enabled = False
            Return
        End If
        Dim requestedFile = reviewFile
        Dim entryText = If(currentEntry Is Nothing, "ملاحظات السجل", "ملاحظات: " & currentEntry.FileName)
        ReviewTitle.Text = entryText
        ResetNoteAction()
        NoteInput.Text = ""
        ' A restored draft brings back its pending operation, which sets the save caption: Edit,
        ' Hide, reply when a reply ID is set, and otherwise a new note.
        If noteDrafts.ContainsKey(requestedFile) Then
            Dim draft = noteDrafts(requestedFile)
            NoteInput.Text = draft.Body
            noteRequest = draft.Request
            noteIdentity = draft.Identity
            noteReplyId = draft.Reply
            noteOperation = draft.Operation
            noteSequence = draft.Sequence
            NoteSave.Text = If(noteOperation = "Edit", "حفظ التصحيح", If(noteOperation = "Hide", "حفظ سبب الإخفاء", If(noteReplyId = Guid.Empty, "إضافة ملاحظة", "حفظ الرد")))
        End If
        Try
            Dim notes = Await Task.Run(Function() reviewStore.ReadNotes(requestedFile))
            Dim events = Await Task.Run(Function() reviewStore.ReadEvents(requestedFile))
            If loadVersion <> noteLoadVersion OrElse requestedFile <> reviewFile OrElse disposedArchive Then Return
            NotesGrid.DataSource = notes : EventsGrid.DataSource = events
            ' For a read-only service, completed or cancelled, the note is labelled as an extra
            ' follow-up, but saving is still allowed.
            If serviceArchiveEnabled AndAlso scopedService.IsReadOnly Then ReviewTitle.Text &= " — تعقيب إضافي على خدمة " & If(scopedService.Status = "Completed", "مكتملة", "ملغاة")
            NoteSave.Enabled = True
        Catch ex As Exception
            ' On error the grids stay cleared and NoteSave keeps the state it had before.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmArchiveRecord.LoadReviewAsync", "تعذر تحميل الملاحظات: " & ex.Message)
        End Try
    End Function
End Class
