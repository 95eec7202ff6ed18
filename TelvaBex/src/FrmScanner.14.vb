' Loads the archive list and imports dropped, pasted or chosen files and images into the bound
' entries list. A refresh reads entries on a background task, overlays revision details when
' review is ready, then rebuilds the list with the existing non-archive group items first. Imports
' go through ImportDataAsync, which hands paths to StageFilesAsync or images to StageImage. The
' busy flag is set before the long work and cleared in Finally, with ApplyAvailability called
' after each change, and list-change events stay off during bulk edits until ResetBindings.
Imports System.IO
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports Newtonsoft.Json
Imports ZaldaTor

Partial Public Class FrmScanner
    Inherits XtraForm

    Private Async Function RefreshArchiveAsync() As Task
        If busy Then Exit Function
        EnsureContext(False)
        busy = True
        ApplyAvailability()
        Try
            ' ReadEntries runs off the UI thread, and the revision query runs only while
            ' reviewReady is set.
            Dim refreshed = Await Task.Run(Function() ReadEntries())
            If reviewReady Then
                Try
                    Dim revisions As DataTable = Await Task.Run(Function() reviewStore.ReadHeads())
                    For Each row As DataRow In revisions.Rows
                        ' Rows match entries by FileID, and rows with no matching entry are
                        ' skipped. For example, FileID 42 with VersionNumber 3 gives entry 42 a
                        ' caption of "إصدار 3 — " followed by the row's UserName.
                        Dim entry = refreshed.FirstOrDefault(Function(item) item.IDNumber = CLng(row("FileID")))
                        If entry IsNot Nothing Then
                            entry.ResolvedRevision = DirectCast(row("RevisionID"), Guid)
                            entry.RevisionNumber = CLng(row("VersionNumber"))
                            entry.RevisionCaption = "إصدار " & entry.RevisionNumber.ToString() & " — " & CStr(row("UserName"))
                        End If
                    Next
                Catch ex As Exception
                    ' After a failure, reviewReady stays False, so later refreshes skip the
                    ' revision query. Entries keep their base files and NoteSave is disabled.
                    reviewReady = False
                    ReviewTitle.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmScanner.RefreshArchiveAsync", "تعذر تحميل الإصدارات؛ المعروض هو الأصل. " & ex.Message)
                    ReviewPanel.Visible = True
                    NoteSave.Enabled = False
                End Try
            End If
            ' The focused ID is captured before Clear. 0 means nothing was focused, so no entry is
            ' refocused.
            Dim selectedID = If(currentEntry Is Nothing, 0L, currentEntry.IDNumber)
            Dim groups = entries.Where(Function(item) Not item.IsArchiveEntry).ToList()
            ' With events off, the bound controls are not notified on each Add. ResetBindings then
            ' sends one reset.
            entries.RaiseListChangedEvents = False
            entries.Clear()
            For Each item In groups.Concat(refreshed)
                item.TypeIcon = TypeIcon(item.FileType)
                entries.Add(item)
            Next
            entries.RaiseListChangedEvents = True
            entries.ResetBindings()
            Await LoadGroupsAsync()
            If selectedID > 0 Then FocusArchiveEntry(entries.FirstOrDefault(Function(item) item.IDNumber = selectedID))
        Finally
            ' This is repeated in Finally so an exception during the rebuild cannot leave the list
            ' silent.
            entries.RaiseListChangedEvents = True
            busy = False
            ApplyAvailability()
        End Try
        ' The preview runs after busy is cleared. It receives Nothing when the focused node's Tag
        ' is not a SilaArchiveEntry.
        Await PreviewAsync(If(GroupList.FocusedNode Is Nothing, Nothing, TryCast(GroupList.FocusedNode.Tag, SilaArchiveEntry)))
    End Function
    Private Async Sub ArchiveDragDrop(sender As Object, e As DragEventArgs)
        ' Drops that come from GroupList or carry the VelratoArchiveSelection format are not
        ' imported.
        If ReferenceEquals(sender, GroupList) OrElse e.Data.GetDataPresent("VelratoArchiveSelection") Then Return
        Await ImportDataAsync(e.Data)
    End Sub
    Private Async Function ImportDataAsync(data As IDataObject) As Task
        ' While busy or scanning, the import returns without any message.
        If busy OrElse scanning Then Return
        Try
            EnsureContext(True)
            If data Is Nothing Then Return
            ' A file drop takes precedence over a bitmap when both formats are present.
            If data.GetDataPresent(DataFormats.FileDrop) Then
                Await StageFilesAsync(DirectCast(data.GetData(DataFormats.FileDrop), String()))
            ElseIf data.GetDataPresent(DataFormats.Bitmap) Then
                ' The image is disposed as soon as StageImage returns.
                Using picture = DirectCast(data.GetData(DataFormats.Bitmap), Image)
                    StageImage(picture)
                End Using
            Else
                ArchiveStatus.Text = "انسخ صورة أو ملفات من ويندوز؛ النصوص والروابط ليست مرفقات."
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Function
    Private Async Function StageFilesAsync(files As IEnumerable(Of String)) As Task
        If busy Then Return
        EnsureContext(True)
        busy = True
        ApplyAvailability()
        Dim failures As New List(Of String)
        ' The normalized group is computed once and used for every file in the batch.
        Dim importContext = VelratoArchiveGroups.Normalize(selectedGroup)
        entries.RaiseListChangedEvents = False
        Try
            For Each filePath In files
                Try
                    ' The limit is 20 × 1024 × 1024 bytes and applies only when
                    ' serviceArchiveEnabled is set. The throw lands in the per-file Catch, so the
                    ' file is reported and the loop continues.
                    If serviceArchiveEnabled AndAlso New FileInfo(filePath).Length > 20971520L Then Throw New IOException("حد مرفقات الخدمة المستوردة 20 ميجابايت.")
                    Dim entry = Await Task.Run(Function() staging.Capture(filePath, importContext))
                    entry.TypeIcon = TypeIcon(entry.FileType)
                    entries.Add(entry)
                Catch ex As Exception
                    ' Each failure is recorded as "name: message" and shown together once the
                    ' batch ends.
                    failures.Add(Path.GetFileName(filePath) & ": " & ex.Message)
                End Try
            Next
        Finally
            entries.RaiseListChangedEvents = True
            entries.ResetBindings()
            busy = False
            ApplyAvailability()
        End Try
        ' This focuses the last entry in the list, which is an earlier entry if every file failed.
        If entries.Count > 0 Then FocusArchiveEntry(entries.Last())
        If failures.Count > 0 Then XtraMessageBox.Show(String.Join(vbCrLf, failures), "ملفات لم تُضف", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        If Not scanning Then ChooseBatchPreparation()
    End Function
    Private Async Sub ChooseFiles()
        If busy OrElse scanning Then Return
        ' Multiselect lets one dialog stage a whole batch.
        Using dialog As New XtraOpenFileDialog() With {.Multiselect = True, .Title = "إضافة ملفات إلى الأرشيف"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Try
                    Await StageFilesAsync(dialog.FileNames)
                Catch ex As Exception
                    ShowError(ex)
                End Try
            End If
        End Using
    End Sub
    Private Async Sub PasteClicked(sender As Object, e As EventArgs) Handles BtnPaste.Click
        Try
            ' The clipboard contents go through the same import path as a drag and drop.
            Await ImportDataAsync(Clipboard.GetDataObject())
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
End Class
