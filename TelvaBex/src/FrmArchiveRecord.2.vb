' Keeps the archive form's attachment list, grid, commands and closing checks in step with a list
' of entries held in memory. Entries come either from the service's attachment table or from a
' local archive store, and both paths pass through FilterCenterFiles. ApplyFilter rebuilds the
' grid rows from that list, and focus, selection and navigation all resolve back to entries by
' reference. New files enter the list unsaved (IDNumber 0) through staging, scanning or dropping,
' and SaveEntry later gives them IDs. The closing handler refuses to close while work, drafts or
' unsaved entries remain.
Imports System.ComponentModel
Imports System.IO
Imports System.Drawing.Imaging
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports TwainDotNet

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The label is checked first because this can run before StatusLabel exists. Entries with
    ''' IDNumber above 0 count as saved and those at 0 as pending, and a working marker is appended
    ''' while busy or scanning.
    ''' </summary>
    Private Sub UpdateStatusText()
        If StatusLabel IsNot Nothing Then
            StatusLabel.Text = entries.Where(Function(x) x.IDNumber > 0).Count.ToString & " محفوظ  •  " &
                               entries.Where(Function(x) x.IDNumber = 0).Count.ToString & " بانتظار الحفظ" &
                               If(busy OrElse scanning, "  •  جارٍ العمل…", "")
        End If
    End Sub

    ''' <summary>
    ''' With the service archive enabled, each attachment row becomes an entry tagged with the
    ''' scoped service's ID. A null SaveDate becomes Date.MinValue, so ApplyFilter's descending sort
    ''' puts such rows last.
    ''' </summary>
    Private Function ReadEntries() As List(Of SilaArchiveEntry)
        If Not serviceArchiveEnabled Then Return FilterCenterFiles(archiveStore.List)
        Dim files = MedicalServiceExecutionService.ReadAttachments(scopedService, MedicalClinicalSql.UserNo)
        Dim out As New List(Of SilaArchiveEntry)
        For Each row As DataRow In files.Rows
            out.Add(New SilaArchiveEntry With {
               .IDNumber = CLng(row("IDNumber")), .FileName = Convert.ToString(row("FileName")), .FileType = Convert.ToString(row("FileType")),
               .FileGroup = Convert.ToString(row("FileGroup")), .SavedAt = If(IsDBNull(row("SaveDate")), Date.MinValue, CDate(row("SaveDate"))),
               .MedicalServiceID = scopedService.MedicalServiceID})
        Next
        Return FilterCenterFiles(out)
    End Function

    Friend Sub ApplyFilter()
        ' bindingFiles stays True for the whole rebuild, and the Finally block resets it even if
        ' building the rows throws.
        bindingFiles = True
        FilesGrid.BeginUpdate()
        Try
            FilesGrid.DataSource = Nothing
            DisposeRowThumbnails()
            loadingThumbnails.Clear()
            thumbnailCache.Clear()
            ' Thumbnails, pending loads and the cache are dropped and thumbnailGeneration is
            ' incremented, so each rebuild starts with a fresh thumbnail state and a new
            ' generation number.
            thumbnailGeneration += 1
            ' Change notifications are muted during the bulk add, and ResetBindings then raises a
            ' single reset instead of one event per row.
            gridRows.RaiseListChangedEvents = False
            gridRows.Clear()
            ' Newest SavedAt comes first, and ties fall to the larger IDNumber. For example, two
            ' entries saved at the same moment with IDs 7 and 0 put the saved one (7) above the
            ' pending one.
            For Each entry In entries.Where(AddressOf MatchesFilter).OrderByDescending(Function(x) x.SavedAt).ThenByDescending(Function(x) x.IDNumber)
                gridRows.Add(New SilaArchiveRecordRow(entry, TypeIcon(entry.FileType)))
            Next
            gridRows.RaiseListChangedEvents = True
            gridRows.ResetBindings()
            FilesGrid.DataSource = gridRows
        Finally
            ' Notifications are turned back on here as well, so a failure partway through can't
            ' leave gridRows silent to the grid.
            gridRows.RaiseListChangedEvents = True
            FilesGrid.EndUpdate()
            bindingFiles = False
        End Try
        UpdateChips()
        UpdateDescription()
    End Sub

    Private Function MatchesFilter(entry As SilaArchiveEntry) As Boolean
        ' A Nothing filter shows every folder. Otherwise the entry's group is normalized, but
        ' currentFilter is compared exactly as stored.
        Return currentFilter Is Nothing OrElse VelratoArchiveGroups.Normalize(entry.FileGroup) = currentFilter
    End Function

    Private Function FocusedEntry() As SilaArchiveEntry
        Dim row = TryCast(CType(FilesGrid.MainView, ColumnView).GetFocusedRow, SilaArchiveRecordRow)
        ' Returns Nothing when no row is focused or the focused row isn't a SilaArchiveRecordRow.
        Return row?.Entry
    End Function

    Private Function SelectedEntries() As List(Of SilaArchiveEntry)
        Dim view As ColumnView = CType(FilesGrid.MainView, ColumnView)
        ' Falls back from the selected rows (deduplicated) to the focused row and then to
        ' currentEntry. The list is empty only when all three are missing.
        Dim rowsOut As List(Of SilaArchiveEntry) = view.GetSelectedRows.Select(Function(handle) TryCast(view.GetRow(handle), SilaArchiveRecordRow)).Where(Function(row) row IsNot Nothing).Select(Function(row) row.Entry).Distinct().ToList
        If rowsOut.Count = 0 Then
            Dim focused As SilaArchiveEntry = FocusedEntry()
            If focused IsNot Nothing Then rowsOut.Add(focused)
        End If
        If rowsOut.Count = 0 AndAlso currentEntry IsNot Nothing Then rowsOut.Add(currentEntry)
        Return rowsOut
    End Function

    Friend Sub FocusArchiveEntry(entry As SilaArchiveEntry)
        If entry Is Nothing OrElse disposedArchive Then Return
        ' The match is by reference in gridRows. An entry hidden by the current filter isn't
        ' found, so focus stays where it was.
        Dim index = gridRows.ToList.FindIndex(Function(row) row.Entry Is entry)
        If index < 0 Then Return
        Dim view As ColumnView = CType(FilesGrid.MainView, ColumnView)
        Dim handle = view.GetRowHandle(index)
        view.FocusedRowHandle = handle
        TryCast(view, GridView)?.MakeRowVisible(handle)
    End Sub

    Private Sub NavigateFiles(delta As Integer)
        If gridRows.Count = 0 Then Return
        Dim view As ColumnView = CType(FilesGrid.MainView, ColumnView)
        ' If there is no current entry, or it isn't visible, this lands on row 0 whatever delta
        ' is. Otherwise the index is clamped: with 5 rows, the current entry at 4 and delta +1,
        ' min(4, 5) keeps it at 4.
        Dim index = If(currentEntry Is Nothing, -1, gridRows.ToList.FindIndex(Function(row) row.Entry Is currentEntry))
        index = Math.Max(0, Math.Min(gridRows.Count - 1, If(index < 0, 0, index + delta)))
        Dim handle = view.GetRowHandle(index)
        view.FocusedRowHandle = handle
        TryCast(view, GridView)?.MakeRowVisible(handle)
    End Sub

    Friend Sub SetFullScreen(fullScreen As Boolean)
        If previewFullscreen = fullScreen Then Return
        previewFullscreen = fullScreen
        If fullScreen Then filesVisibleBeforeFullscreen = Not MainSplit.Panel2Collapsed
        MainSplit.Panel2Collapsed = fullScreen OrElse Not filesVisibleBeforeFullscreen
        Commands.Visible = Not fullScreen
        HeaderLabel.Visible = Not fullScreen
        DescriptionLabel.Visible = Not fullScreen
        If Not fullScreen Then Preview.Refresh()
    End Sub

    Private Sub UpdatePreviewCommands()
        ' Edit and Versions need a saved entry (IDNumber > 0), reviewReady and no running work,
        ' and Edit also needs write access. Export looks at all entries rather than the filtered
        ' rows, and Open External needs exactly one selected entry.
        MenuEdit.Enabled = reviewReady AndAlso currentEntry IsNot Nothing AndAlso currentEntry.IDNumber > 0 AndAlso CanWrite() AndAlso Not busy
        MenuVersions.Enabled = reviewReady AndAlso currentEntry IsNot Nothing AndAlso currentEntry.IDNumber > 0 AndAlso Not busy
        MenuCopy.Enabled = currentEntry IsNot Nothing
        MenuExport.Enabled = entries.Count > 0
        MenuPrint.Enabled = currentEntry IsNot Nothing
        MenuOpenExternal.Enabled = SelectedEntries.Count = 1
    End Sub

    Private Function AddTargetFolder() As String
        ' Returns an empty string when no folder filter is set. Callers normalize the result
        ' again.
        Return If(currentFilter Is Nothing, "", VelratoArchiveGroups.Normalize(currentFilter))
    End Function

    Friend Sub StageImage(source As Image)
        ' The context is ensured before a staging path is requested. The image is written as PNG
        ' under a timestamp name with one-second resolution.
        EnsureContext(True)
        Dim target = staging.NewPath("صورة-" & DateTime.Now.ToString("yyyyMMdd-HHmmss") & ".png")
        source.Save(target, ImageFormat.Png)
        ' The entry keeps IDNumber 0, so it counts as pending until SaveEntry runs. Its group is
        ' the current folder, so the new row matches the active filter.
        Dim entry As New SilaArchiveEntry With {.FileName = Path.GetFileName(target), .FileType = ".png",
                                                 .FileGroup = VelratoArchiveGroups.Normalize(AddTargetFolder()),
                                                 .LocalPath = target, .LegacyImage = Not serviceArchiveEnabled, .SavedAt = DateTime.Now}
        entries.Add(entry)
        ApplyFilter()
        FocusArchiveEntry(entry)
        ApplyAvailability()
    End Sub

    Public Sub BtnAttachment_Click(sender As Object, e As EventArgs, Optional SelectedFilePath As String = "", Optional SelectedDocumentID As String = "", Optional SelectedDocumentType As Long = 0, Optional SelectedLblTitel As String = "") Handles BtnAttachment.Click
        ' Nothing happens when IsDocumentDon is set, and an empty path falls back to the file
        ' picker.
        If IsDocumentDon Then Return
        If String.IsNullOrWhiteSpace(SelectedFilePath) Then
            ChooseFiles()
            Return
        End If
        Try
            ' Unlike StageImage, this saves at once. The file is captured into a temporary staging
            ' area that is disposed after the upload.
            Using staging As New SilaArchiveStaging
                Dim entry As SilaArchiveEntry = staging.Capture(SelectedFilePath, VelratoArchiveGroups.Normalize(AddTargetFolder()))
                If serviceArchiveEnabled Then
                    If serviceReadOnly OrElse scopedService.IsArchiveReadOnly Then Throw New UnauthorizedAccessException("This service archive is read-only.")
                    ' The service path rejects read-only archives and files over 20 × 1024 × 1024
                    ' = 20,971,520 bytes.
                    If New FileInfo(entry.LocalPath).Length > 20 * 1024 * 1024 Then Throw New IOException("Attachment exceeds 20 MB.")
                    entry.IDNumber = MedicalServiceExecutionService.AddAttachment(scopedService, entry.FileName, entry.FileType, entry.FileGroup, File.ReadAllBytes(entry.LocalPath), MedicalClinicalSql.UserNo())
                    RememberServiceFile(entry)
                Else
                    ' Without the service archive, the file goes into a store keyed by the given
                    ' document ID and type, and the addition is written to the user history.
                    Dim store As New SilaArchiveStore(MedicalClinicalSql.ConnectionString, CLng(OBJ.ToDec(SelectedDocumentID, Nothing)), SelectedDocumentType, MedicalClinicalSql.UserNo) With {.SourceKey = ArchiveSourceKey}
                    entry.IDNumber = store.Insert(entry)
                    SetUserHistory(SelectedDocumentType, CLng(OBJ.ToDec(SelectedDocumentID, Nothing)), "إضافة مرفق للأرشيف", entry.FileName & " — " & SelectedLblTitel)
                End If
            End Using
            ' The list is refreshed only when the form has a handle and a store, and any failure
            ' along the way ends in ShowError.
            If IsHandleCreated AndAlso archiveStore IsNot Nothing Then RefreshClicked(Nothing, EventArgs.Empty)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Read-only flags throw before any write. On the local store, Recover is tried first and
    ''' Insert runs only when Recover returns False.
    ''' </summary>
    Private Sub SaveEntry(entry As SilaArchiveEntry)
        If serviceReadOnly Then Throw New UnauthorizedAccessException("This service archive is read-only.")
        If IsDocumentDon Then Throw New UnauthorizedAccessException("This archive is read-only.")
        If Not serviceArchiveEnabled Then
            If Not archiveStore.Recover(entry, staging) Then entry.IDNumber = archiveStore.Insert(entry)
            Return
        End If
        ' AttemptedID is set through the receipt callback of AddAttachmentWithReceipt. If that ID
        ' now exists on the service, the file is downloaded and compared byte for byte. A match
        ' adopts the ID instead of uploading again, and a mismatch throws. An ID that is absent is
        ' cleared, and the upload proceeds.
        If entry.AttemptedID > 0 Then
            Dim attempt = MedicalServiceExecutionService.ReadAttachments(scopedService, MedicalClinicalSql.UserNo).AsEnumerable.Any(Function(row) CLng(row("IDNumber")) = entry.AttemptedID)
            If attempt Then
                Dim bytes = MedicalServiceExecutionService.ReadAttachment(scopedService, entry.AttemptedID, MedicalClinicalSql.UserNo)
                Dim path = staging.NewPath(entry.FileName)
                File.WriteAllBytes(path, bytes)
                If Not SilaArchiveStore.SameContent(path, entry.LocalPath) Then Throw New IOException("تعذر مطابقة نتيجة الحفظ السابقة.")
                entry.IDNumber = entry.AttemptedID
                ' The service context is reloaded after the stored attachment is adopted.
                scopedService = MedicalServiceExecutionService.LoadContext(scopedService.ConnectionString, scopedService.MedicalServiceID, MedicalClinicalSql.UserNo)
                Return
            End If
            entry.AttemptedID = 0
        End If
        ' The limit here is 50 MB, while the direct attachment button allows 20 MB.
        If New FileInfo(entry.LocalPath).Length > 50 * 1024 * 1024 Then Throw New IOException("حد مستندات الخدمة 50 ميجابايت.")
        entry.IDNumber = MedicalServiceExecutionService.AddAttachmentWithReceipt(scopedService, entry.FileName, entry.FileType, entry.FileGroup, File.ReadAllBytes(entry.LocalPath), MedicalClinicalSql.UserNo, Sub(id) entry.AttemptedID = id)
    End Sub

    Private Sub RememberServiceFile(entry As SilaArchiveEntry)
        ' A row is added only if its IDNumber isn't present yet, so repeated calls add nothing
        ' more. Values are given in column order: ID, service ID, file name.
        If Not SavedServiceFiles.AsEnumerable().Any(Function(row) CLng(row("IDNumber")) = entry.IDNumber) Then
            SavedServiceFiles.Rows.Add(entry.IDNumber, scopedService.MedicalServiceID, entry.FileName)
        End If
    End Sub

    Private Sub PrintClicked(sender As Object, e As ItemClickEventArgs) Handles MenuPrint.ItemClick
        Try
            ' If DemandCenterExport throws, nothing is printed and the error is shown.
            DemandCenterExport()
            Preview.Print()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub MoreClicked(sender As Object, e As EventArgs) Handles BtnMore.Click
        ' The popup opens at the button's bottom-right corner, converted to screen coordinates.
        ArchiveMenu.ShowPopup(BtnMore.PointToScreen(New Point(BtnMore.Width, BtnMore.Height)))
    End Sub

    Private Sub DeleteMenuClicked(sender As Object, e As ItemClickEventArgs) Handles MenuDelete.ItemClick, MenuDeleteAll.ItemClick
        ' The clicked item is passed as sender so DeleteClicked can tell single delete from delete
        ' all.
        DeleteClicked(e.Item, EventArgs.Empty)
    End Sub

    Private Sub ScanClicked(sender As Object, e As EventArgs) Handles BtnScanMulti.Click, MenuSelectSource.ItemClick
        Try
            ' Both the scan button and Select Source run through here. The source item only opens
            ' the device dialog after EnsureTwain.
            If busy OrElse scanning Then Return
            EnsureContext(True)
            EnsureTwain()
            If TryCast(e, ItemClickEventArgs)?.Item Is MenuSelectSource Then
                twain.SelectSource()
                Return
            End If
            scanning = True
            ApplyAvailability()
            twain.StartScanning(New ScanSettings With {.UseDocumentFeeder = False, .ShowTwainUI = False, .ShowProgressIndicatorUI = True, .UseDuplex = False, .Resolution = ResolutionSettings.ColourPhotocopier, .ShouldTransferAllPages = True})
        Catch ex As Exception
            scanning = False
            ApplyAvailability()
            ShowError(ex)
        End Try
    End Sub

    Private Sub RegisterDropSurface(control As Control)
        ' FilesGrid and FolderChips are skipped, and so are all their children because the
        ' recursion stops there. FilesGrid has its own drag handlers.
        If control Is FilesGrid OrElse control Is FolderChips Then Return
        control.AllowDrop = True
        AddHandler control.DragEnter, AddressOf ArchiveDragEnter
        AddHandler control.DragDrop, AddressOf ArchiveDragDrop
        For Each child As Control In control.Controls
            RegisterDropSurface(child)
        Next
    End Sub

    Private Sub ArchiveDragEnter(sender As Object, e As DragEventArgs)
        ' A drag from this form's own grid, marked by the SilaArchiveSelection format, is left
        ' alone here. External files or bitmaps get Copy only when writable and idle.
        If e.Data.GetDataPresent("SilaArchiveSelection") Then Return
        e.Effect = If(CanWrite() AndAlso Not busy AndAlso Not scanning AndAlso (e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Bitmap)), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    Private Sub GridMouseDown(sender As Object, e As MouseEventArgs) Handles FilesGrid.MouseDown
        dragStart = e.Location
    End Sub

    Private Sub GridMouseMove(sender As Object, e As MouseEventArgs) Handles FilesGrid.MouseMove
        ' A drag starts only after the mouse moves at least 12 pixels in Manhattan distance: dx 5
        ' + dy 6 = 11 doesn't start one, 7 + 5 = 12 does.
        If e.Button <> MouseButtons.Left OrElse busy OrElse Not CanWrite() OrElse Math.Abs(e.X - dragStart.X) + Math.Abs(e.Y - dragStart.Y) < 12 Then Return
        dragEntries = SelectedEntries()
        If dragEntries.Count = 0 Then Return
        Try
            ' DoDragDrop blocks until the drop ends, so dragEntries holds the selection for
            ' exactly that time. The data object carries this form itself.
            FilesGrid.DoDragDrop(New DataObject("SilaArchiveSelection", Me), DragDropEffects.Move)
        Finally
            dragEntries = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' DragOver is handled too, so the effect is re-evaluated as the pointer moves. Rows dragged
    ''' from this grid can't be dropped back onto it.
    ''' </summary>
    Private Sub GridDragEnter(sender As Object, e As DragEventArgs) Handles FilesGrid.DragEnter, FilesGrid.DragOver
        If e.Data.GetDataPresent("SilaArchiveSelection") Then
            e.Effect = DragDropEffects.None
            Return
        End If
        e.Effect = If(CanWrite() AndAlso Not busy AndAlso Not scanning AndAlso (e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Bitmap)), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        ' Ctrl+V and Delete are taken over only when no text box has focus, so editing keeps its
        ' normal keys. Delete also needs focus inside the grid, and returning True marks the key
        ' as handled.
        If keyData = (Keys.Control Or Keys.V) AndAlso Not TextInputFocused() Then
            BtnPaste.PerformClick() : Return True
        ElseIf keyData = Keys.Delete AndAlso FilesGrid.ContainsFocus AndAlso Not TextInputFocused() Then
            DeleteClicked(MenuDelete, EventArgs.Empty) : Return True
        ElseIf keyData = Keys.Escape AndAlso previewFullscreen Then
            SetFullScreen(False)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Function TextInputFocused() As Boolean
        ' Walks down through whichever child contains focus until it reaches the innermost one,
        ' then tests that control's type.
        Dim focused As Control = Me
        Do
            Dim child = focused.Controls.Cast(Of Control).FirstOrDefault(Function(c) c.ContainsFocus)
            If child Is Nothing Then Exit Do
            focused = child
        Loop
        Return TypeOf focused Is TextBoxBase OrElse
               TypeOf focused Is DevExpress.XtraEditors.TextEdit
    End Function

    Private Sub ClosingArchive(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Checks run in this order: the allowClose bypass, running work, unsaved drafts, unsaved
        ' files. Each prompt cancels this close and issues a new Close through BeginInvoke once
        ' the handler returns.
        If allowClose Then
            PersistSplit()
            Return
        End If
        If busy OrElse scanning OrElse noteBusy Then
            e.Cancel = True
            StatusLabel.Text = "انتظر اكتمال العملية الحالية قبل الإغلاق."
            Return
        End If
        If pendingRevisions.Count > 0 OrElse NoteInput.Text.Length > 0 OrElse noteDrafts.Values.Any(Function(value) value.Body.Length > 0) Then
            e.Cancel = True
            Dim answer = XtraMessageBox.Show("توجد مسودات تحرير أو ملاحظات غير محفوظة. نعم: حفظ، لا: تجاهل، إلغاء: عودة.", "مسودات الأرشيف",
                                             MessageBoxButtons.YesNoCancel)
            ' Discarding drafts re-runs Close through this handler, so unsaved files are still
            ' checked next. Cancel leaves e.Cancel True and the form open.
            If answer = DialogResult.No Then
                pendingRevisions.Clear() : noteDrafts.Clear() : NoteInput.Text = ""
                BeginInvoke(New Action(AddressOf Close))
            ElseIf answer = DialogResult.Yes Then
                BeginInvoke(New Action(AddressOf SaveReviewDraftsAndClose))
            End If
            Return
        End If
        If entries.Any(Function(x) x.IDNumber = 0) Then
            e.Cancel = True
            Dim result = XtraMessageBox.Show("توجد ملفات لم تُحفظ. نعم: حفظ، لا: تجاهل، إلغاء: العودة.", "إغلاق الأرشيف", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If result = DialogResult.Cancel Then Return
            If result = DialogResult.Yes Then
                BeginInvoke(New Action(AddressOf SaveAndClose))
            Else
                ' allowClose makes the re-issued Close skip every check and only persist the
                ' split.
                allowClose = True
                BeginInvoke(New Action(AddressOf Me.Close))
            End If
        Else
            PersistSplit()
        End If
    End Sub

    Private Sub PersistSplit()
        Try
            ' The width is stored only while the file panel is shown. Registry errors are
            ' swallowed so that they can't interrupt closing.
            If Not MainSplit.Panel2Collapsed Then Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\TelvaBex\Archive", "RecordSplit", MainSplit.Panel2.Width)
        Catch
        End Try
    End Sub
End Class
