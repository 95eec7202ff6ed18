' Loads the archive form: it checks the licence, builds the archive store from one of three
' connection strings, restores the saved splitter width, then sets up review, refreshes, focuses
' the center file and checks audio and phone upload, in that order, before raising ArchiveReady. A
' refresh reads entries off the UI thread, overlays revision heads when review is ready, and
' rebuilds the bound list. Refreshes and tile focus changes both end in PreviewEntryAsync, where a
' shared counter lets only the newest request update the preview.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveRecord
    Inherits XtraForm

    Private Async Sub ArchiveLoaded(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Access is refused only when the archive service is off and FormAccess also fails for
            ' the form's Tag.
            If Not serviceArchiveEnabled AndAlso Not GlobalVariables.FormAccess(CStr(Me.Tag), False) Then Throw New UnauthorizedAccessException("ترخيصك لا يدعم الأرشيف الإلكتروني.")
            ' The connection string comes from the center store first, then the scoped service
            ' when the archive service is on, otherwise the clinical connection. Without a center
            ' reference the storage kind is Document, and the authorization callback is passed
            ' only in center mode.
            archiveStore = New SilaArchiveStore(If(centerStore IsNot Nothing, centerStore.ConnectionString, If(serviceArchiveEnabled, scopedService.ConnectionString, MedicalClinicalSql.ConnectionString)), TempDocumentID, TempDocumentType, MedicalClinicalSql.UserNo, CType(If(centerReference Is Nothing, SilaArchiveStorageKind.Document, centerReference.Storage), Integer), If(centerStore Is Nothing, Nothing, New Action(Of SqlConnection, SqlTransaction, String)(AddressOf AuthorizeCenter)))
            HeaderLabel.Text = "الأرشيف الإلكتروني | " & TempLblTitel
            Text = HeaderLabel.Text
            archiveStore.SourceKey = ArchiveSourceKey
            archiveStore.RestrictSource = centerStore IsNot Nothing
            Dim savedSplit As Integer = CInt(If(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\TelvaBex\Archive", "RecordSplit", 430), 430))
            ' The saved value is the right panel's width, kept between 260 and half the form
            ' width. For example, width 1000 and saved 430 give min(430, 500) = 430, so the
            ' distance is 570, but never below Panel1MinSize.
            MainSplit.SplitterDistance = Math.Max(MainSplit.Panel1MinSize, MainSplit.Width - Math.Max(260, Math.Min(savedSplit, MainSplit.Width \ 2)))
            Await PrepareReviewAsync()
            Await RefreshArchiveAsync()
            Await FocusCenterFileAsync()
            Await CheckAudioAvailabilityAsync()
            Await CheckPhoneUploadAvailabilityAsync()
            RaiseEvent ArchiveReady(Me, EventArgs.Empty)
        Catch ex As Exception
            ShowError(ex)
            ' Any load failure shows the error and closes the form, so it never stays
            ' half-initialised.
            allowClose = True
            Close()
        End Try
    End Sub

    Private Async Function RefreshArchiveAsync() As Task
        ' A refresh requested while another is running is dropped rather than queued.
        If busy Then Return
        EnsureContext(False)
        busy = True
        ApplyAvailability()
        Dim refreshed As List(Of SilaArchiveEntry)
        Try
            refreshed = Await Task.Run(AddressOf ReadEntries)
            ' If revisions fail to load, review stays off and note saving is disabled, but the
            ' original entries still load.
            If reviewReady Then
                Try
                    Dim revisions As DataTable = Await Task.Run(AddressOf reviewStore.ReadHeads)
                    For Each row As DataRow In revisions.Rows
                        ' Entries are matched to revision heads by IDNumber against FileID.
                        ' Entries without a head keep their values.
                        Dim match As SilaArchiveEntry = refreshed.FirstOrDefault(Function(item) item.IDNumber = CLng(row("FileID")))
                        If match IsNot Nothing Then
                            match.ResolvedRevision = CType(row("RevisionID"), Guid)
                            match.RevisionNumber = CLng(row("VersionNumber"))
                            match.RevisionCaption = "إصدار " & match.RevisionNumber.ToString() & " — " & CStr(row("UserName"))
                        End If
                    Next
                Catch revisionError As Exception
                    reviewReady = False
                    ReviewTitle.Text = VelratoFailureDiagnostics.CustomerFailureMessage(revisionError, "FrmArchiveRecord.RefreshArchiveAsync", "تعذر تحميل الإصدارات؛ المعروض هو الأصل. " & revisionError.Message)
                    ReviewPanel.Visible = True : NoteSave.Enabled = False
                End Try
            End If
            ' Focus is remembered by ID because the list is rebuilt with new entry objects.
            Dim focus As Long = If(currentEntry Is Nothing, 0, currentEntry.IDNumber)
            ' Rows not yet archived are kept and placed ahead of the refreshed archive rows.
            Dim pending = entries.Where(Function(row) Not row.IsArchiveEntry).ToList
            entries.RaiseListChangedEvents = False : entries.Clear()
            For Each item In pending.Concat(refreshed) : entries.Add(item) : Next
            entries.RaiseListChangedEvents = True : entries.ResetBindings()
            Await LoadGroupsAsync() : ApplyFilter()
            If focus > 0 Then FocusArchiveEntry(entries.FirstOrDefault(Function(row) row.IDNumber = focus))
        Finally
            ' List events and the busy flag are restored even if the rebuild throws. A thrown
            ' error skips the preview below.
            entries.RaiseListChangedEvents = True : busy = False : ApplyAvailability()
        End Try
        Await PreviewEntryAsync(FocusedEntry)
    End Function

    Private Async Sub TileFocused()
        ' This ignores focus events raised while files are being rebound or the form is closing.
        If bindingFiles OrElse disposedArchive OrElse Disposing Then
            Exit Sub
        End If
        Dim rowEntry As SilaArchiveEntry = FocusedEntry()
        If rowEntry Is currentEntry Then
            Exit Sub
        End If
        currentEntry = rowEntry
        UpdatePreviewCommands()
        Await PreviewEntryAsync(rowEntry)
    End Sub

    Private Async Function PreviewEntryAsync(entry As SilaArchiveEntry) As Task
        ' Each call takes a new number. If call 1 is still in LoadReviewAsync when call 2 starts,
        ' call 1 then sees 1 ≠ 2 and returns.
        previewVersion += 1
        Dim version As Integer = previewVersion
        Await LoadReviewAsync()
        If version <> previewVersion OrElse disposedArchive Then Return
        If entry Is Nothing Then
            Preview.ShowMessage(If(gridRows.Count = 0, "اسحب الملفات هنا أو اضغط لصق", "اختر ملفًا لمعاينته هنا"))
            UpdatePreviewCommands()
            Return
        End If
        Preview.ShowMessage("جارٍ تحميل " & entry.FileName & "…")
        Try
            ' Materialize is passed as a function, so the preview control decides when the file
            ' content is fetched.
            Dim request As New SilaArchivePreviewRequest With {.FileName = entry.FileName, .Caption = entry.RevisionCaption, .Materialize = Function() Materialize(entry)}
            If VelratoArchiveAudioPlayer.Supports(entry.FileType) Then request.AudioCaption = Function() entry.FileName
            Await Preview.ShowAsync(request)
        Catch ex As Exception
            ' Errors appear in the preview area instead of propagating, so the commands below
            ' still update.
            Preview.ShowMessage(VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmArchiveRecord.PreviewEntryAsync", entry.FileName & vbNewLine & ex.Message & vbNewLine & "يمكنك حفظ نسخة أو فتح الملف خارجيًا."))
        End Try
        UpdatePreviewCommands()
    End Function

End Class
