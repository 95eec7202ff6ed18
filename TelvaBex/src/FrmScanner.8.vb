' Drives archive browsing on the scanner form: queuing preparation of archive entries, opening
' folder and tree items into the preview (optionally fullscreen), loading image thumbnails and
' moving dragged entries into a group. Thumbnail loads share folderGeneration, thumbnailGate,
' loadingThumbnails and thumbnailCache, and check disposedArchive after each await so late results
' from a replaced folder or closed form are dropped.
Imports System.Security.Cryptography
Imports System.Net.Http
Imports System.Web
Imports DevExpress.Data
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.ServiceProcess
Imports DevExpress.Spreadsheet
Imports Tesseract
Imports System.Runtime.InteropServices
Imports DevExpress.XtraTreeList.Nodes
Imports System.Windows.Forms
Imports System.Threading.Tasks
Imports ZaldaTor
Imports System.Net.Mail

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Shared so it can run with an explicit store and storage kind. An omitted revision is
    ''' Guid.Empty, since Nothing converts to a Guid's default value.
    ''' </summary>
    Friend Shared Async Function QueuePreparationCoreAsync(ByVal entry As SilaArchiveEntry, ByVal store As VelratoArchiveCenterStore, ByVal storage As SilaArchiveStorageKind, Optional ByVal revision As Guid = Nothing) As Task
        Await SilaArchivePreparation.QueueAsync(entry, store, storage, revision)
    End Function

    Private Async Function QueuePreparationAsync(ByVal entry As SilaArchiveEntry, Optional ByVal revision As Guid = Nothing) As Task
        ' Uses this form's centerStore and converts archiveStore.StorageKind to the archive
        ' storage enum.
        Await QueuePreparationCoreAsync(entry, centerStore, CType(archiveStore.StorageKind, SilaArchiveStorageKind), revision)
    End Function

    Private Async Function FocusCenterFileAsync() As Task
        If centerReference Is Nothing OrElse centerReference.FileID <= 0 Then Return
        ' FirstOrDefault yields Nothing when no entry has that ID, and that Nothing is still
        ' passed on.
        Dim entry = entries.FirstOrDefault(Function(value) value.IDNumber = centerReference.FileID)
        FocusArchiveEntry(entry)
        Await PreviewAsync(entry)
    End Function

    Private Async Function CheckPhoneUploadAvailabilityAsync() As Task
        ' Reset first so an early return or a failed check leaves phone upload unavailable.
        phoneUploadAvailable = False
        If IsDisposed OrElse disposedArchive Then Return
        Try
            Dim connectionString = OBJ.SQLconn.ConnectionString
            ' The connection string is read on the UI thread first, and only the availability
            ' check runs in the background.
            phoneUploadAvailable = Await Task.Run(Function() SilaArchivePhoneUpload.Available(connectionString))
        Catch
            phoneUploadAvailable = False
        End Try
        ' Checked again because the form may have closed while the background check ran.
        If Not IsDisposed AndAlso Not disposedArchive Then ApplyAvailability()
    End Function

    Private Async Sub OpenWorkspaceItem(ByVal item As SilaArchiveFolderItem, ByVal expanded As Boolean)
        ' Cancels any delayed single-click action so it cannot run after this open.
        workspaceClickTimer.Stop()
        pendingWorkspaceItem = Nothing
        If item Is Nothing Then Return
        If item.IsFolder Then
            ' A folder only navigates on an expanded open; a plain open of a folder does nothing
            ' more.
            If expanded Then ShowArchiveFolder(item.Folder, True)
            Return
        End If
        RememberFolderPosition()
        selectedGroup = VelratoArchiveGroups.Normalize(item.Entry.FileGroup)
        Await PreviewAsync(item.Entry)
        If expanded AndAlso Not previewFullscreen Then FullscreenClicked(Nothing, EventArgs.Empty)
    End Sub

    Private Async Sub LoadFolderThumbnail(ByVal item As SilaArchiveFolderItem)
        ' Only the listed image extensions get real thumbnails, and loadingThumbnails stops the
        ' same item from loading twice.
        If item Is Nothing OrElse item.Entry Is Nothing OrElse loadingThumbnails.Contains(item) OrElse Not {".jpg", ".jpeg", ".png", ".bmp", ".tif", ".tiff", ".gif"}.Contains(item.Entry.FileType.ToLowerInvariant()) Then Return
        loadingThumbnails.Add(item)
        ' A generation that changes during the awaits means the folder view was replaced, so the
        ' image is discarded.
        Dim generation = folderGeneration
        Await thumbnailGate.WaitAsync()
        Dim image As Image = Nothing
        Try
            If generation <> folderGeneration OrElse disposedArchive Then Return
            image = Await Task.Run(Function() ReadResizedArchiveImage(item.Entry.LocalPath, SilaArchiveThumbnails.ThumbnailSize, SilaArchiveThumbnails.ThumbnailSize))
            If image IsNot Nothing AndAlso generation = folderGeneration AndAlso Not disposedArchive Then
                ' Shared type icons from folderTypeImages are kept alive because other items still
                ' show them.
                If Not folderTypeImages.Values.Contains(item.Thumbnail) Then item.Thumbnail.Dispose()
                item.Thumbnail = image
                ' Ownership passes to the item, so Finally must not dispose it.
                image = Nothing
                thumbnailCache.Enqueue(item)
                ' Caps real thumbnails at 64: loading a 65th evicts the oldest, which reverts to
                ' its type icon and leaves loadingThumbnails so it can load again.
                While thumbnailCache.Count > 64
                    Dim stale = thumbnailCache.Dequeue()
                    If stale.Thumbnail IsNot Nothing AndAlso Not folderTypeImages.Values.Contains(stale.Thumbnail) Then stale.Thumbnail.Dispose()
                    stale.Thumbnail = FolderTypeIcon(stale.Entry.FileType)
                    loadingThumbnails.Remove(stale)
                End While
                FolderGrid.RefreshDataSource()
            End If
        Catch
        Finally
            If image IsNot Nothing Then image.Dispose()
            thumbnailGate.Release()
            If disposedArchive AndAlso staging IsNot Nothing Then staging.Dispose()
        End Try

    End Sub

    Private Async Sub WorkspaceDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles FolderGrid.DragDrop
        ' Accepts only moves whose selection data is this same form, so drags from another form
        ' are ignored.
        If e.Effect = DragDropEffects.Move AndAlso selectedGroup IsNot Nothing AndAlso e.Data.GetDataPresent("SilaArchiveSelection") AndAlso Object.ReferenceEquals(e.Data.GetData("SilaArchiveSelection"), Me) Then
            If dragEntries IsNot Nothing Then Await ChangeGroupsAsync("Move", "", selectedGroup, dragEntries)
            ShowArchiveFolder(browseFolder, False)
        End If

    End Sub

    Private Async Sub OpenTreeItem(ByVal sender As Object, ByVal e As EventArgs) Handles GroupList.DoubleClick
        Dim node = GroupList.FocusedNode
        If node Is Nothing Then Return
        ' The node's Tag holds either an entry or a folder string, and TryCast tells them apart.
        Dim entry = TryCast(node.Tag, SilaArchiveEntry)
        If entry IsNot Nothing Then
            Await PreviewAsync(entry)
            If Not previewFullscreen Then FullscreenClicked(Nothing, EventArgs.Empty)
        Else
            ShowArchiveFolder(TryCast(node.Tag, String), True)
        End If
    End Sub

End Class
