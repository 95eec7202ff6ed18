' Commits edited or restored archive revisions, browses an entry's revision history, and probes
' whether audio recording and phone upload can be offered. ShowArchiveVersions builds a
' PendingArchiveRevision, registers it in pendingRevisions and hands it to CommitRevisionAsync.
' That method saves on a worker thread, points selectedRevisions at the new request, offers
' preparation and refreshes the preview. The busy flag with ApplyAvailability brackets the save,
' and the history dialog refuses to open while busy.
Imports System.IO
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveRecord
    Inherits XtraForm

    ''' <summary>
    ''' The draft leaves pendingRevisions only after SaveRevision returns. On a conflict it stays,
    ''' and the user may rebase it onto the newest revision for a retry.
    ''' </summary>
    Private Async Function CommitRevisionAsync(ByVal draft As PendingArchiveRevision) As Task
        Dim message As String = ""
        Dim conflict As Boolean
        ' Setting busy before ApplyAvailability disables controls for the save; the Finally block
        ' clears it even when an exception is thrown.
        busy = True
        ApplyAvailability()
        Try
            ' The byte-length ceiling applies only when serviceArchiveEnabled is set. The
            ' IOException falls into the general Catch, so the draft is kept and its message is
            ' shown.
            If serviceArchiveEnabled AndAlso New FileInfo(draft.Path).Length > 52428800 Then
                Throw New IOException("الإصدار الناتج يتجاوز حد حجم الأرشيف؛ لم يتم تغيير الأصل.")
            End If
            Await Task.Run(Sub()
                               reviewStore.SaveRevision(draft.Entry.IDNumber, draft.Request, draft.Parent, draft.Path, draft.Name, draft.Recipe, draft.Description)
                           End Sub)
            ' Pointing the entry at the request ID makes the later preview show the revision just
            ' saved.
            selectedRevisions(draft.Entry.IDNumber) = draft.Request
            pendingRevisions.Remove(draft.Entry.IDNumber)
            message = "حُفظ الإصدار الجديد — " & draft.Description

            Dim newEntry As New SilaArchiveEntry With {.IDNumber = draft.Entry.IDNumber, .FileName = draft.Name, .LocalPath = draft.Path}
            Using prepare As New FrmArchivePrepareBatch(New List(Of SilaArchiveEntry) From {newEntry})
                If prepare.ShowDialog(Me) = DialogResult.OK Then Await QueuePreparationAsync(newEntry, draft.Request)
            End Using
            ' Preparation problems are appended to the success status rather than replacing it.
            If newEntry.PreparationError.Length > 0 Then message &= vbCrLf & newEntry.PreparationError
        Catch ex As DBConcurrencyException
            conflict = True
        Catch ex As Exception
            message = "لم يُؤكد حفظ الإصدار؛ المسودة باقية لإعادة المحاولة بزر تحرير. " & ex.Message
        Finally
            busy = False : ApplyAvailability()
        End Try
        If conflict Then
            ' Row 0 is taken as the newest revision, matching ShowArchiveVersions. An empty
            ' history rebases onto Guid.Empty.
            Dim updated As DataTable = Await Task.Run(Function() reviewStore.ReadRevisions(draft.Entry.IDNumber))
            If XtraMessageBox.Show("حُفظ إصدار أحدث. مسودتك باقية. هل تريد جعل مسودتك إصدارًا جديدًا بعد الإصدار الأحدث؟ يمكنك اختيار لا لمراجعة المقارنة أولًا.", "تعارض الإصدارات", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                ' A fresh Request ID makes the retried save distinct from the rejected one.
                draft.Parent = If(updated.Rows.Count = 0, Guid.Empty, CType(updated.Rows(0)("RevisionID"), Guid)) : draft.Request = Guid.NewGuid()
                message = "تم تحديث أساس الحفظ. اضغط تحرير لإعادة حفظ المسودة."
            Else
                message = "مسودة التحرير باقية؛ راجع الإصدار الأحدث من الإصدارات والمقارنة."
            End If
        End If

        ' The preview refreshes on every outcome, and the status text changes only when a message
        ' was set.
        Await PreviewEntryAsync(draft.Entry)
        If message <> "" Then StatusLabel.Text = message
    End Function

    Private Async Sub ShowArchiveVersions(ByVal sender As Object, ByVal e As EventArgs) Handles MenuVersions.ItemClick
        ' Opens only for a saved entry with a positive ID, when review is ready and no save is
        ' running.
        Dim entry As SilaArchiveEntry = If(reviewReady AndAlso Not busy AndAlso currentEntry IsNot Nothing AndAlso currentEntry.IDNumber > 0, currentEntry, Nothing)
        If entry Is Nothing Then Return
        Try
            Dim history As DataTable:history = Await Task.Run(Function() reviewStore.ReadRevisions(entry.IDNumber))
            ' The first row is the current revision; Guid.Empty stands for the original when there
            ' is no history.
            Dim currentRevision As Guid = If(history.Rows.Count = 0, Guid.Empty, CType(history.Rows(0)("RevisionID"), Guid))
            ' The dialog receives a copy, so its edits cannot disturb the history table used
            ' below.
            Using versions As New FrmArchiveVersions(history.Copy(), Function(revision As Guid) ResolveRevision(entry, revision, history, ""))
                If versions.ShowDialog(Me) = DialogResult.OK Then
                    If versions.RestoreSelected Then
                        Dim recipe As String:recipe = ""
                        Dim sourcePath As String:sourcePath = ResolveRevision(entry, versions.SelectedRevision, history, recipe)
                        Dim sourceLabel As String
                        ' A selection of Guid.Empty means the original. Otherwise First finds the
                        ' matching row's VersionNumber and throws if none matches, which ShowError
                        ' reports.
                        If versions.SelectedRevision = Guid.Empty Then
                            sourceLabel = "الأصل"
                        Else
                            sourceLabel = "إصدار " & history.AsEnumerable().First(Function(row) CType(row("RevisionID"), Guid) = versions.SelectedRevision)("VersionNumber").ToString()
                        End If
                        ' The parent is the revision current when the dialog opened, so a save
                        ' made meanwhile leads to the conflict path.
                        Dim draft As New PendingArchiveRevision With {.Entry = entry, .Parent = currentRevision, .Path = sourcePath, .Name = Path.GetFileName(sourcePath), .Recipe = recipe, .Description = "استعادة " & sourceLabel}
                        pendingRevisions(entry.IDNumber) = draft:Await CommitRevisionAsync(draft)
                    Else
                        ' Without a restore, OK only switches which revision is previewed.
                        selectedRevisions(entry.IDNumber) = versions.SelectedRevision:Await PreviewEntryAsync(entry)
                    End If
                End If
            End Using
        Catch ex As Exception : ShowError(ex) : End Try
    End Sub

    Private Async Function CheckAudioAvailabilityAsync() As Task
        ' Reset first, so any failure leaves recording disallowed.
        audioAllowed = False
        If Not HasSavedRecordContext() OrElse Not CanWrite() Then
            BtnRecordAudio.Visible = False
        Else
            Try
                Dim sourceStore As VelratoArchiveCenterStore = If(centerStore, SilaArchiveCenterRuntime.CreateStore())
                ' When no store or reference is cached, a new store and a reference built from the
                ' temporary document identifiers are used.
                Dim reference As VelratoArchiveFileRef = If(centerReference, New VelratoArchiveFileRef() With {.Storage = CType(archiveStore.StorageKind, SilaArchiveStorageKind), .DocumentID = TempDocumentID, .DocumentType = TempDocumentType, .SourceKey = ArchiveSourceKey})
                Await Task.Run(Sub()
                                   ' The probe opens the stream and disposes it at once; any
                                   ' exception hides the button and becomes its tooltip.
                                   sourceStore.ReadStream(reference).Dispose()
                               End Sub)
                audioAllowed = True
            Catch ex As Exception
                BtnRecordAudio.ToolTip = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "لا تتوفر صلاحية التسجيل الصوتي هنا.")
            End Try
            ' The form may have closed during the await.
            If Not IsDisposed Then BtnRecordAudio.Visible = audioAllowed
        End If
    End Function

    Private Async Function CheckPhoneUploadAvailabilityAsync() As Task
        phoneUploadAvailable = False
        ' The disposal check runs both before and after the awaited probe.
        If IsDisposed OrElse disposedArchive Then Return
        Try
            Dim source As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            ' The same check as the scanner and the attachments strip: the upload tables the dialog writes to.
            phoneUploadAvailable = Await Task.Run(Function() SilaArchivePhoneUpload.Available(source))
        Catch
            ' Any failure counts as unavailable.
            phoneUploadAvailable = False
        End Try
        If IsDisposed OrElse disposedArchive Then Return
        ApplyAvailability()
    End Function

End Class
