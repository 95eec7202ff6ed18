' Handles the notes panel for the current scanned file: it sets up a review store, loads notes and
' events for the selected file, and saves new notes, replies, corrections and hide reasons.
' PrepareReviewAsync must succeed first, because it sets reviewReady and every other path checks
' that flag. LoadReviewAsync and SaveReviewNote share the fields reviewFile, the note* action
' fields and noteBusy, and noteDrafts keeps unsaved text per file ID. ReviewAction only fills
' those action fields and the input box; nothing is written until SaveReviewNote runs.
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars
Imports System.Data
Imports System.Data.SqlClient
Imports ZaldaTor.Core
Imports ZaldaTor.Core.Crm

Partial Public Class FrmScanner
    Inherits XtraForm

#Region "WORKSPACE NOTES AND AUTHORIZED CORRECTIONS"

    Private Async Function PrepareReviewAsync() As Task
        ' The service ID is passed only when the service archive is enabled, otherwise Guid.Empty.
        reviewStore = New SilaArchiveReviewStore(archiveStore.ConnectionStringForReview, TempDocumentID, TempDocumentType, MedicalClinicalSql.UserNo(),
                                                 If(serviceArchiveEnabled, scopedService.MedicalServiceID, Guid.Empty),
                                                 AddressOf AuthorizeReview,
                                                 archiveStore.StorageKind)
        ' An explicit source key is applied only when a center store exists and the key is
        ' non-empty.
        If centerStore IsNot Nothing AndAlso ArchiveSourceKey.Length > 0 Then reviewStore.ExplicitSourceKey = ArchiveSourceKey
        Try
            Await Task.Run(Sub() reviewStore.EnsureSchema())
            reviewReady = True
        Catch ex As Exception
            reviewReady = False
            ' On failure the panel is still shown with the error text, and saving is disabled;
            ' reviewReady stays False, so later loads and saves exit at their guards.
            ArchiveStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmScanner.PrepareReviewAsync", "الأصول متاحة؛ تعذر تجهيز الملاحظات والإصدارات: " & ex.Message)
            ReviewTitle.Text = ArchiveStatus.Text
            ReviewPanel.Visible = True
            NoteSave.Enabled = False
        End Try
    End Function

    Private Async Sub ToggleReview(sender As Object, e As EventArgs) Handles WorkspaceNotes.Click
        ReviewPanel.Visible = Not ReviewPanel.Visible
        ' Notes are loaded only when the panel becomes visible, not when it is hidden.
        If ReviewPanel.Visible Then Await LoadReviewAsync()
    End Sub

    Private Async Function LoadReviewAsync() As Task
        If Not reviewReady OrElse Not ReviewPanel.Visible OrElse noteBusy Then Exit Function
        ' Each call takes a new version number, and results are applied only if no newer load has
        ' started. For example, a load for file 5 gets version 3, the user moves to file 7 and a
        ' load gets version 4; when file 5's data returns, 3 <> 4, so it is discarded.
        noteLoadVersion += 1
        Dim version As Integer = noteLoadVersion
        ' Runs while reviewFile still holds the previously shown file.
        RememberNoteDraft()
        reviewFile = If(currentEntry Is Nothing, CType(0, Long), currentEntry.IDNumber)
        NotesGrid.DataSource = Nothing
        EventsGrid.DataSource = Nothing
        ' An entry whose IDNumber is 0 has not been saved yet. It is marked -1 so it never matches
        ' the record-level key 0, and note entry stays disabled.
        If currentEntry IsNot Nothing AndAlso reviewFile = 0 Then
            reviewFile = CType(-1, Long)
            NoteInput.Text = ""
            ReviewTitle.Text = "احفظ الملف قبل إضافة ملاحظاته"
            NoteSave.Enabled = False
            Exit Function
        End If
        Dim selectedFile As Long = reviewFile
        ReviewTitle.Text = If(currentEntry Is Nothing, "ملاحظات السجل", "ملاحظات: " & currentEntry.FileName)
        ResetNoteAction()
        NoteInput.Text = ""
        ' Restores the half-written note and its pending action for this file.
        If noteDrafts.ContainsKey(selectedFile) Then
            Dim draft = noteDrafts(selectedFile)
            NoteInput.Text = draft.Body
            noteRequest = draft.Request
            noteIdentity = draft.Identity
            noteReplyId = draft.Reply
            noteOperation = draft.Operation
            noteSequence = draft.Sequence
            NoteSave.Text = If(noteOperation = "Edit", "حفظ التصحيح", If(noteOperation = "Hide", "حفظ سبب الإخفاء", If(noteReplyId = Guid.Empty, "إضافة ملاحظة", "حفظ الرد")))
        End If
        Try
            ' The flag is True when there is no entry, or when the entry allows neither correction
            ' nor reply and the service archive is off. AndAlso binds tighter than OrElse here.
            Dim notes As DataTable = Await Task.Run(Function() reviewStore.ReadNotes(selectedFile, currentEntry Is Nothing OrElse Not currentEntry.CanCorrect AndAlso Not currentEntry.CanReply AndAlso Not serviceArchiveEnabled))
            Dim events As DataTable = Await Task.Run(Function() reviewStore.ReadEvents(selectedFile))
            ' Also drops the result if the form's archive was disposed during the awaits.
            If version <> noteLoadVersion OrElse selectedFile <> reviewFile OrElse disposedArchive Then Exit Function
            NotesGrid.DataSource = notes
            EventsGrid.DataSource = events
            If serviceArchiveEnabled AndAlso scopedService.IsReadOnly Then ReviewTitle.Text &= " — تعقيب إضافي على خدمة " & If(scopedService.Status = "Completed", "مكتملة", "ملغاة")
            NoteSave.Enabled = True
        Catch ex As Exception
            ArchiveStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmScanner.LoadReviewAsync", "تعذر تحميل الملاحظات: " & ex.Message)
        End Try
    End Function

    Private Async Sub RefreshFolderReview()
        Await LoadReviewAsync()
    End Sub

    Private Async Sub SaveReviewNote(sender As Object, e As EventArgs) Handles NoteSave.Click
        ' Whitespace-only input is ignored without any message.
        If noteBusy OrElse Not reviewReady OrElse String.IsNullOrWhiteSpace(NoteInput.Text) Then Exit Sub
        noteBusy = True
        NoteSave.Enabled = False
        ' The file and text are captured before the await, so navigating away during the save does
        ' not redirect it.
        Dim selectedFile As Long = reviewFile
        Dim body As String = NoteInput.Text.Trim
        NoteInput.Enabled = False
        Dim saved As Boolean = False
        Try
            ' The branches differ only in the operation name; any operation other than Edit or
            ' Hide is saved as Add.
            Await Task.Run(Sub()
                               Select Case noteOperation
                                   Case "Edit"
                                       reviewStore.SaveNote(selectedFile, noteRequest, noteIdentity, noteReplyId, "Edit", body, noteSequence)
                                   Case "Hide"
                                       reviewStore.SaveNote(selectedFile, noteRequest, noteIdentity, noteReplyId, "Hide", body, noteSequence)
                                   Case Else
                                       reviewStore.SaveNote(selectedFile, noteRequest, noteIdentity, noteReplyId, "Add", body, noteSequence)
                               End Select
                           End Sub)
            NoteInput.Text = ""
            ' The draft is cleared only after a successful save; on failure the text stays in the
            ' box.
            noteDrafts.Remove(selectedFile)
            ResetNoteAction()
            saved = True
        Catch ex As Exception
            ShowError(ex)
        Finally
            noteBusy = False
            NoteSave.Enabled = True
            NoteInput.Enabled = True
        End Try
        ' The reload runs after Finally has cleared noteBusy, because LoadReviewAsync exits while
        ' noteBusy is True.
        If saved Then Await LoadReviewAsync()
    End Sub

    Private Async Sub ReviewAction(sender As Object, e As EventArgs) Handles NoteReply.Click, NoteCorrect.Click, NoteHide.Click, NoteHistory.Click
        Dim row As DataRow = NotesView.GetFocusedDataRow
        If row Is Nothing OrElse noteBusy Then Exit Sub
        If sender Is NoteHistory Then
            Try
                ' All events are read with key 0 and filtered here by comparing AggregateID to the
                ' note ID as strings.
                Dim events As DataTable = Await Task.Run(Function() reviewStore.ReadEvents(0))
                Dim timelineText As String = String.Join(Environment.NewLine & Environment.NewLine, events.AsEnumerable().Where(Function(eventRow) eventRow("AggregateID").ToString = row("NoteID").ToString).Select(Function(eventRow) eventRow("When").ToString & " — " & eventRow("User").ToString & Environment.NewLine & eventRow("Body").ToString))
                XtraMessageBox.Show(timelineText, "تاريخ الملاحظة", MessageBoxButtons.OK)
            Catch ex As Exception
                ShowError(ex)
            End Try
            Exit Sub
        End If
        ' Clears any earlier pending action, so switching from a correction to a reply does not
        ' carry the old identity or sequence.
        ResetNoteAction()
        If sender Is NoteReply Then
            ' A reply sets only the parent note ID; noteOperation keeps the value set by
            ' ResetNoteAction.
            noteReplyId = CType(row("NoteID"), Guid)
            NoteInput.Text = ""
            NoteSave.Text = "حفظ الرد"
        Else
            noteIdentity = CType(row("NoteID"), Guid)
            ' A note with no ReplyTo is a top-level note, recorded as Guid.Empty.
            noteReplyId = If(row.IsNull("ReplyTo"), Guid.Empty, CType(row("ReplyTo"), Guid))
            noteSequence = CLng(row("Sequence"))
            noteOperation = If(sender Is NoteHide, "Hide", "Edit")
            ' Hiding starts with an empty box for the reason, while a correction starts from the
            ' current body.
            NoteInput.Text = If(sender Is NoteHide, "", CStr(row("Body")))
            NoteSave.Text = If(sender Is NoteHide, "حفظ سبب الإخفاء", "حفظ التصحيح")
        End If
        NoteInput.Focus()
    End Sub
#End Region

End Class
