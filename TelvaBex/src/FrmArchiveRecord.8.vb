' Archive-form code that loads image thumbnails for grid rows, builds the folder (group) list, and
' provides small async helpers for import, preparation queueing and focusing the center file.
' Thumbnail loads share several fields: loadingThumbnails blocks duplicate loads, thumbnailGate
' limits concurrency, thumbnailGeneration discards stale results, and thumbnailCache caps how many
' decoded images are kept. Group loading reads names from the store, registers groups that exist
' only on entries, and falls back to entry-derived names if anything fails.
Imports DevExpress.Data.Filtering
Imports DevExpress.Drawing
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Layout
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO.Compression

Imports System.Security.Permissions
Imports System.Threading.Tasks
Imports System.Windows.Forms


Partial Public Class FrmArchiveRecord
    Inherits XtraForm

    Private Async Sub LoadThumbnail(row As SilaArchiveRecordRow)
        ' A row stays in loadingThumbnails until it is evicted from the cache, so a row that is
        ' loading or already has a thumbnail is not reloaded.
        If row Is Nothing OrElse row.Entry Is Nothing OrElse loadingThumbnails.Contains(row) Then Return

        Dim imageFile = {".jpg", ".jpeg", ".png", ".bmp", ".tif", ".tiff", ".gif"}
        ' FileType is lowercased before the check, so ".JPG" matches ".jpg"; any other type keeps
        ' its type icon.
        If Not imageFile.Contains(row.Entry.FileType.ToLowerInvariant()) Then Return

        loadingThumbnails.Add(row)
        ' The generation is captured before waiting on the gate; if thumbnailGeneration changes in
        ' the meantime, the result is dropped.
        Dim generation = thumbnailGeneration
        Await thumbnailGate.WaitAsync()
        Dim image As Image = Nothing
        Try
            If generation <> thumbnailGeneration OrElse disposedArchive Then Return
            ' Materializing and decoding run off the UI thread.
            image = Await Task.Run(Function() ThumbnailOf(MaterializeOriginal(row.Entry)))
            If image Is Nothing OrElse generation <> thumbnailGeneration OrElse disposedArchive Then Return

            ' Shared type icons are not disposed, because other rows reference the same images.
            If Not typeIcons.Values.Contains(row.Thumbnail) Then row.Thumbnail.Dispose()
            row.Thumbnail = image
            ' Clearing the local variable hands ownership to the row, so Finally does not dispose
            ' the image now shown.
            image = Nothing
            thumbnailCache.Enqueue(row)

            ' With a cap of 64, the 65th load evicts the oldest row: it reverts to its type icon
            ' and leaves loadingThumbnails, so it can be loaded again later.
            While thumbnailCache.Count > 64
                Dim old = thumbnailCache.Dequeue()
                If old.Thumbnail IsNot Nothing AndAlso Not typeIcons.Values.Contains(old.Thumbnail) Then
                    old.Thumbnail.Dispose()
                End If
                old.Thumbnail = TypeIcon(old.Entry.FileType)
                loadingThumbnails.Remove(old)
            End While

            FilesGrid.RefreshDataSource()
        Catch
        Finally
            If image IsNot Nothing Then image.Dispose()
            thumbnailGate.Release()
            ' If the form was disposed during a load, staging is disposed here, after the gate has
            ' been released.
            If disposedArchive AndAlso staging IsNot Nothing Then staging.Dispose()
        End Try
    End Sub

    Public Async Function ImportExternalDataAsync(data As IDataObject) As Task
        ' Imports through the common path, passing Nothing as the second argument.
        Await ImportDataAsync(data, Nothing)
    End Function

    ''' <summary>
    ''' Omitting revision passes Guid.Empty.
    ''' </summary>
    Private Async Function QueuePreparationAsync(entry As SilaArchiveEntry, Optional revision As Guid = Nothing) As Task
        Await SilaArchivePreparation.QueueAsync(entry, centerStore, CType(archiveStore.StorageKind, SilaArchiveStorageKind), revision)
    End Function

    Private Async Function FocusCenterFileAsync() As Task
        ' A FileID of zero or less means there is no center file to focus.
        If centerReference Is Nothing OrElse centerReference.FileID <= 0 Then Return
        Dim centerEntry = entries.FirstOrDefault(Function(entry) entry.IDNumber = centerReference.FileID)
        FocusArchiveEntry(centerEntry)
        Await PreviewEntryAsync(centerEntry)
    End Function

    Private Async Function LoadGroupsAsync() As Task
        Try
            Dim groupDatabase = Await Task.Run(Function() LoadArchiveGroupsWithRetry(groupRetries))
            groupNames = groupDatabase.AsEnumerable().Select(Function(row) CStr(row("GroupName"))).ToList()
            Dim entryGroupNames = entries.Select(Function(entry) entry.FileGroup).Where(Function(name) Not String.IsNullOrWhiteSpace(name)).Distinct().ToList()
            If CanWrite() Then
                Dim legacyInsertFailed = False
                For Each groupName In entryGroupNames
                    ' Names longer than 255 characters, names with surrounding spaces, and the
                    ' reserved filter labels are not registered.
                    If groupName.Length > 255 OrElse groupName <> groupName.Trim() OrElse
                       {"*", "كل الملفات", "بدون مجموعة"}.Contains(groupName) Then Continue For
                    Try
                        Await Task.Run(Sub() archiveStore.ChangeGroup("Create", "", groupName, Nothing))
                    Catch ex As Exception
                        legacyInsertFailed = True
                    End Try
                    ' Once one create fails, the flag stays set, so each later name is also
                    ' checked against a fresh reload.
                    If Not legacyInsertFailed Then Continue For
                    Dim verification = Await Task.Run(Function() LoadArchiveGroups())
                    If Not verification.AsEnumerable().Any(Function(row) CStr(row("GroupName")) = groupName) Then
                        ' The exception falls into the Catch below, which switches to
                        ' entry-derived names.
                        Throw New InvalidOperationException("تعذر تسجيل المجموعة القديمة: " & groupName)
                    End If
                Next
            End If
            Dim groupHierarchy = Await Task.Run(Function() LoadArchiveGroups())
            ' ToDictionary compares names ordinally and fails on duplicate names; Convert.ToString
            ' turns a DBNull parent into an empty string.
            groupParents = groupHierarchy.AsEnumerable().ToDictionary(
                Function(row) CStr(row("GroupName")),
                Function(row) Convert.ToString(row("ParentGroupName")),
                StringComparer.Ordinal)
            ' The union keeps entry groups that the store lacks, ordered by FolderNameComparer.
            groupNames = groupParents.Keys.Union(entryGroupNames).OrderBy(Function(name) name, FolderNameComparer).ToList()
            groupsReady = True
        Catch ex As Exception
            groupsReady = False
            groupNames = entries.Select(Function(entry) entry.FileGroup).Where(Function(name) Not String.IsNullOrWhiteSpace(name)).Distinct().ToList()
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmArchiveRecord.LoadGroupsAsync", "تعذر تجهيز إدارة المجلدات: " & ex.Message)
        End Try
        ' The current filter is cleared when no group or entry uses it anymore.
        If Not String.IsNullOrEmpty(currentFilter) AndAlso Not groupNames.Contains(currentFilter) AndAlso
           Not entries.Any(Function(entry) entry.FileGroup = currentFilter) Then currentFilter = Nothing
        UpdateChips()
        UpdateDescription()
    End Function
End Class
