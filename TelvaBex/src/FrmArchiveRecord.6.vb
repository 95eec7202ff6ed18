' Manages the archive record form's review side: expanding a group into its descendants, saving
' group changes, keeping per-file note drafts, checking review permissions, and turning archive
' entries into local staging files. Materialize picks a revision, either the one in
' selectedRevisions or the first row from reviewStore.ReadRevisions, and caches its staged path in
' revisionPaths; with no revision it falls back to MaterializeOriginal. serviceArchiveEnabled
' decides throughout whether work goes to MedicalServiceExecutionService or archiveStore. The note
' fields set by ResetNoteAction are the ones RememberNoteDraft saves for the file under review.
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Http
Imports System.Net.Http.Headers

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Walks groupParents (key is child, value is parent) breadth-first, collecting the name and
    ''' every descendant in a list that grows while it is read. For example, with B→A and C→B,
    ''' GroupBranch("A") gives [A], then [A,B], then [A,B,C]. The Contains check keeps a cycle from
    ''' looping forever.
    ''' </summary>
    Private Function GroupBranch(name As String) As List(Of String)
        Dim result As New List(Of String) From {name}, index As Integer
        While index < result.Count
            result.AddRange(groupParents.Where(Function(x) x.Value = result(index) AndAlso Not result.Contains(x.Key)).Select(Function(x) x.Key).ToList())
            index += 1
        End While
        Return result
    End Function

    Private Sub PersistGroupChange(action As String, name As String, replacement As String, chosen As IList(Of SilaArchiveEntry))
        ' Only one target is written. Service mode passes the scoped service and the current user,
        ' and the early return skips the local store.
        If serviceArchiveEnabled Then
            MedicalServiceExecutionService.ChangeArchiveGroup(scopedService, MedicalClinicalSql.UserNo(), action, name, replacement, chosen)
            Return
        End If
        archiveStore.ChangeGroup(action, name, replacement, chosen)
    End Sub

    Private Sub RememberNoteDraft()
        ' A negative reviewFile means no file is under review, so no draft is saved.
        If reviewFile < 0 Then
            Return
        End If
        ' Empty text drops any stored draft rather than keeping a blank one.
        If NoteInput.Text.Length = 0 Then
            noteDrafts.Remove(reviewFile)
            Return
        End If
        ' Stores the ids and operation with the text, so a pending edit or reply comes back with
        ' the same request and identity.
        noteDrafts(reviewFile) = New ArchiveNoteDraft With {.Body = NoteInput.Text, .Request = noteRequest,
            .Identity = noteIdentity, .Reply = noteReplyId, .Operation = noteOperation, .Sequence = noteSequence}
    End Sub

    ''' <summary>
    ''' Throws on any denial and returns normally when the action is allowed. The context, center,
    ''' same-user and saved-record checks run before the mode-specific rules.
    ''' </summary>
    Private Sub AuthorizeReview(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, action As String)
        EnsureContext(False)
        AuthorizeCenter(c, tx, action)
        Dim user = MedicalClinicalSql.UserNo()
        If user <> archiveStore.UserForReview Then
            Throw New UnauthorizedAccessException("تغير مستخدم الجلسة.")
        End If
        If action <> "Read" AndAlso Not HasSavedRecordContext() Then
            Throw New InvalidOperationException("احفظ السجل أولًا.")
        End If
        If serviceArchiveEnabled Then
            Dim commentOnly = MedicalServiceExecutionService.AuthorizeArchiveReview(c, tx, scopedService, user, action)
            ' On a read-only service, every write is blocked except a Comment when the service
            ' reports comment-only access.
            If action <> "Read" AndAlso serviceReadOnly AndAlso (Not commentOnly OrElse action <> "Comment") Then
                Throw New UnauthorizedAccessException("الأرشيف للقراءة فقط.")
            End If
            ' A comment-only Comment needs ChArchiveAddendum and returns here, skipping the
            ' general permission check below.
            If commentOnly AndAlso action = "Comment" Then
                If Not SilaArchiveReviewStore.HasPermission(c, tx, user, "ChArchiveAddendum") Then
                    Throw New UnauthorizedAccessException("لا تملك صلاحية التعقيب على الخدمة المغلقة.")
                End If
                Return
            End If
        Else
            ' Without the service, access follows the form's Tag, and IsDocumentDon makes the
            ' archive read-only.
            If Not GlobalVariables.FormAccess(CStr(MyBase.Tag), False) Then
                Throw New UnauthorizedAccessException("الأرشيف غير متاح.")
            End If
            If action <> "Read" AndAlso IsDocumentDon Then
                Throw New UnauthorizedAccessException("الأرشيف للقراءة فقط.")
            End If
        End If
        If action <> "Read" Then
            ' Edit maps to ChArchiveEdit and Moderate to ChArchiveModerate; any other non-Read
            ' action needs ChArchiveComment.
            Dim permission = If(action = "Edit", "ChArchiveEdit", If(action = "Moderate", "ChArchiveModerate", "ChArchiveComment"))
            If Not SilaArchiveReviewStore.HasPermission(c, tx, user, permission) Then
                Throw New UnauthorizedAccessException("لا تملك صلاحية هذا الإجراء في الأرشيف.")
            End If
        End If
    End Sub

    Friend Function Materialize(entry As SilaArchiveEntry) As String
        ' Unsaved entries (IDNumber ≤ 0) and a review store that isn't ready both use the original
        ' file.
        If Not reviewReady OrElse entry.IDNumber <= 0 Then
            Return MaterializeOriginal(entry)
        End If
        Dim revisions = reviewStore.ReadRevisions(entry.IDNumber), revision As Guid
        If Not selectedRevisions.TryGetValue(entry.IDNumber, revision) Then
            ' With no explicit choice, the first returned row is used; no rows gives Guid.Empty,
            ' which means the original.
            revision = If(revisions.Rows.Count = 0, Guid.Empty, CType(revisions.Rows(0)("RevisionID"), Guid))
        End If
        entry.ResolvedRevision = revision
        If revision = Guid.Empty Then
            entry.RevisionNumber = 0
            entry.RevisionCaption = "الأصل"
            Return MaterializeOriginal(entry)
        End If
        Dim row = revisions.AsEnumerable().FirstOrDefault(Function(item) CType(item("RevisionID"), Guid) = revision)
        ' A selected revision that is missing from the list raises IOException instead of silently
        ' showing another version.
        If row Is Nothing Then
            Throw New IO.IOException("الإصدار المختار لم يعد متاحًا.")
        End If
        entry.RevisionNumber = CLng(row("VersionNumber"))
        ' CreatedAt is treated as UTC and shown in local time.
        entry.RevisionCaption = "إصدار " & entry.RevisionNumber.ToString() & " — " & CStr(row("UserName")) & " — " & Date.SpecifyKind(CDate(row("CreatedAt")), DateTimeKind.Utc).ToLocalTime().ToString("yyyy/MM/dd HH:mm")
        ' The lock covers both the cache check and the write, so one revision is not staged twice
        ' at once. A cached path is reused only while its file still exists.
        SyncLock revisionPaths
            Dim existing As String = Nothing
            If revisionPaths.TryGetValue(revision, existing) AndAlso File.Exists(existing) Then
                Return existing
            End If
            Dim path = staging.NewPath(CStr(row("FileName")))
            reviewStore.MaterializeRevision(entry.IDNumber, revision, path)
            revisionPaths(revision) = path
            Return path
        End SyncLock
    End Function

    Private Function MaterializeOriginal(entry As SilaArchiveEntry) As String
        ' A saved entry must still be listed by ReadEntries; otherwise IOException.
        If entry.IDNumber > 0 AndAlso Not ReadEntries().Any(Function(item) item.IDNumber = entry.IDNumber) Then
            Throw New IO.IOException("الملف لم يعد متاحًا في هذا الأرشيف.")
        End If
        If Not String.IsNullOrEmpty(entry.LocalPath) AndAlso File.Exists(entry.LocalPath) Then
            Return entry.LocalPath
        End If
        Dim path = staging.NewPath(entry.FileName)
        If serviceArchiveEnabled Then
            IO.File.WriteAllBytes(path, MedicalServiceExecutionService.ReadAttachment(scopedService, entry.IDNumber, MedicalClinicalSql.UserNo()))
        Else
            archiveStore.ReadToFile(entry, path)
        End If
        ' Legacy images take their extension from the decoded format, and any unrecognised format
        ' becomes ".png".
        If entry.LegacyImage Then
            ' Using closes the image's file handle before the possible Move below.
            Using image = System.Drawing.Image.FromFile(path)
                Dim format = If(image.RawFormat.Guid = System.Drawing.Imaging.ImageFormat.Jpeg.Guid, ".jpg", If(image.RawFormat.Guid = System.Drawing.Imaging.ImageFormat.Bmp.Guid, ".bmp", If(image.RawFormat.Guid = System.Drawing.Imaging.ImageFormat.Tiff.Guid, ".tif", If(image.RawFormat.Guid = System.Drawing.Imaging.ImageFormat.Gif.Guid, ".gif", ".png"))))
                entry.FileType = format
                entry.FileName = IO.Path.ChangeExtension(entry.FileName, format)
            End Using
            ' Example: a legacy entry scan.bmp that decodes as JPEG becomes scan.jpg with FileType
            ' ".jpg". If the staged path doesn't end in ".jpg", the file is moved to a new staging
            ' path for that name.
            If Not String.Equals(IO.Path.GetExtension(path), entry.FileType, StringComparison.OrdinalIgnoreCase) Then
                Dim renamed = staging.NewPath(entry.FileName)
                IO.File.Move(path, renamed)
                path = renamed
            End If
        End If
        entry.LocalPath = path
        Return path
    End Function

    Private Sub ResetNoteAction()
        ' A fresh request and identity mark a new Add, and the reply link is cleared.
        noteRequest = Guid.NewGuid()
        noteIdentity = Guid.NewGuid()
        noteReplyId = Guid.Empty
        noteOperation = "Add"
        noteSequence = 0
        NoteSave.Text = "إضافة ملاحظة"
    End Sub

    Private Sub NoteKeys(sender As Object, e As KeyEventArgs) Handles NoteInput.KeyDown
        ' Ctrl+Enter submits through the save button; SuppressKeyPress keeps the newline out of
        ' the input.
        If e.Control AndAlso e.KeyCode = Keys.Return Then
            e.SuppressKeyPress = True
            NoteSave.PerformClick()
        End If
    End Sub

    Private Sub NoteDisplay(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles NotesView.CustomColumnDisplayText, EventsView.CustomColumnDisplayText
        If e.Column.FieldName = "Operation" Then
            ' Unlisted operation values keep the grid's default text.
            Select Case Convert.ToString(e.Value)
                Case "Add" : e.DisplayText = "ملاحظة"
                Case "Edit" : e.DisplayText = "معدّلة"
                Case "Hide" : e.DisplayText = "مخفية"
                Case "Addendum" : e.DisplayText = "تعقيب إضافي"
            End Select
            Return
        End If
        ' Stored times are treated as UTC, as in the revision caption.
        If e.Column.FieldName = "CreatedAt" AndAlso TypeOf e.Value Is Date Then
            e.DisplayText = Date.SpecifyKind(CDate(e.Value), DateTimeKind.Utc).ToLocalTime().ToString("yyyy/MM/dd HH:mm")
        End If
    End Sub
End Class
