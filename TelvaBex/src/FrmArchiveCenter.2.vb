' Drives the archive center's file list. It turns the grid selection into file references, then
' fills the details pane and the right-click menu from them. Its actions open record, folder, job
' and diagnostics dialogs, and most refresh the list when the dialog closes. Row thumbnails are
' owned here: search results get placeholder images, loaded images are attached only while the
' generation counter still matches, and replaced images wait in a retired list until
' ReleaseRowImages disposes them. Loaded restores the preview state from the registry, prepares
' the schema off the UI thread, then reloads the tree and searches, in that order.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.WinExplorer
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports Microsoft.Win32

Partial Public Class FrmArchiveCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Filters As FlowLayoutPanel
    Friend MoreMenu As ContextMenuStrip
    Friend ContentSplit As SplitContainer
    Friend FileDetails As TableLayoutPanel
    Friend FileTitleLabel As LabelControl
    Friend FilePathLabel As LabelControl
    Friend FileMetaLabel As LabelControl
    ''' <summary>
    ''' Rendered to a 72×72 bitmap for each row in ReplaceSearchRows, so every row has its own
    ''' placeholder image until a real thumbnail is published.
    ''' </summary>
    Friend FilePlaceholder As SvgImage

    ''' <summary>
    ''' Increased by ReleaseCenter; PublishThumbnail drops any image whose version differs, so
    ''' thumbnails requested before the change are never attached.
    ''' </summary>
    Private generation As Integer
    ''' <summary>
    ''' Set while Loaded assigns PrepareAuto; FilterChanged ignores edits while it is True.
    ''' </summary>
    Private binding As Boolean
    ''' <summary>
    ''' Saved to the registry value PreviewVisible as 1 or 0 and read back in Loaded; when False the
    ''' preview panel is collapsed.
    ''' </summary>
    Private previewWanted As Boolean

    ''' <summary>
    ''' Maps each selected row handle to its file and skips rows that are not SilaArchiveCenterRow.
    ''' With no selection it falls back to the focused row, so the result is empty only when neither
    ''' exists.
    ''' </summary>
    Private Function SelectedFiles() As List(Of VelratoArchiveFileRef)
        Dim view = CType(FileGrid.MainView, ColumnView)
        Dim selected = view.GetSelectedRows().Select(Function(handle) TryCast(view.GetRow(handle), SilaArchiveCenterRow)).Where(Function(row) row IsNot Nothing).Select(Function(row) row.File).ToList()
        If selected.Count = 0 Then
            Dim focused = TryCast(view.GetFocusedRow(), SilaArchiveCenterRow)
            If focused IsNot Nothing Then selected.Add(focused.File)
        End If
        Return selected
    End Function

    Private Sub ShowEmptyPreview(message As String)
        ClearViewer()
        Preview.ShowMessage(message)
    End Sub

    ''' <summary>
    ''' Returns True after clearing the preview; ClosingCenter and PreviewToggleClicked act on that
    ''' result.
    ''' </summary>
    Private Function ClearViewer() As Boolean
        Preview.Clear()
        previewIdentity = ""
        Return True
    End Function

    ''' <summary>
    ''' An empty selection hides the pane and leaves the labels as they were. One file shows its
    ''' details, several show a count, and the per-file buttons are shown only for a single file.
    ''' </summary>
    Private Sub UpdateFileDetails(selected As List(Of VelratoArchiveFileRef))
        Dim singleFile = selected.Count = 1
        FileDetails.Visible = selected.Count > 0
        If selected.Count <> 0 Then
            If singleFile Then
                Dim file = selected(0)
                ' A blank title falls back to the file name.
                FileTitleLabel.Text = If(String.IsNullOrWhiteSpace(file.Title), file.FileName, file.Title)
                Dim parts = New String() {file.SourceName, file.SheetName, file.RecordTitle, file.GroupName}.Where(Function(p) Not String.IsNullOrWhiteSpace(p))
                FilePathLabel.Text = String.Join("  ›  ", parts)
                ' The type loses its leading dot and is upper-cased, so ".pdf" becomes "PDF"; a
                ' null type gives an empty entry that the join below filters out.
                Dim meta As New List(Of String) From {If(file.FileType, "").TrimStart("."c).ToUpperInvariant()}
                ' DateTime.MinValue means no save date, so no date entry is added.
                If file.SavedAt <> DateTime.MinValue Then meta.Add(file.SavedAt.ToString("yyyy/MM/dd HH:mm"))
                If Not String.IsNullOrWhiteSpace(file.SearchState) Then meta.Add(file.SearchState)
                If Not String.IsNullOrWhiteSpace(file.Description) Then meta.Add(file.Description)
                FileMetaLabel.Text = String.Join("  •  ", meta.Where(Function(m) m <> ""))
            Else
                FileTitleLabel.Text = selected.Count.ToString() & " ملفات محددة"
                FilePathLabel.Text = "التنزيل وواتساب والتجهيز للبحث تشمل كل المحدد."
                FileMetaLabel.Text = ""
            End If
            ' FileGridMouseUp copies only visible buttons into the context menu, so hiding these
            ' here also removes them from that menu.
            For Each button In New SimpleButton() {OpenFile, OpenRecord, OpenRecordArchive, EditMetadata}
                button.Visible = singleFile
            Next
            Dim muted = VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.WindowColor)
            For Each label In New LabelControl() {FilePathLabel, FileMetaLabel}
                label.Appearance.ForeColor = muted
                label.Appearance.Options.UseForeColor = True
            Next
        End If
    End Sub

    Private Sub MoreButtonClicked(sender As Object, e As EventArgs) Handles MoreButton.Click
        MoreMenu.Show(MoreButton, New Point(0, MoreButton.Height))
    End Sub

    Private Sub FileGridMouseUp(sender As Object, e As MouseEventArgs)
        ' The menu is built fresh on each right click from the visible action buttons. Each item
        ' calls PerformClick, so menu and button share one handler. Each icon is a new 16×16
        ' bitmap rendered from the button's SVG, which DisposeMenu frees.
        If e.Button = MouseButtons.Right AndAlso SelectedFiles().Count <> 0 Then
            Dim menu As New ContextMenuStrip With {.RightToLeft = RightToLeft.Yes, .Font = New Font("Segoe UI", 10.0F)}
            For Each button In New SimpleButton() {OpenFile, OpenRecord, OpenRecordArchive, EditMetadata, ExportFiles, SendWhatsApp, PrepareSearch}
                If button.Visible Then
                    menu.Items.Add(button.Text, SvgBitmap.Create(button.ImageOptions.SvgImage).Render(New Size(16, 16), Nothing, DefaultBoolean.Default, DefaultBoolean.Default), Sub(s, args) button.PerformClick())
                End If
            Next
            ' Disposal of the menu and its item icons is queued until after the Closed event has
            ' returned, so the menu is not disposed while it is still raising its own event.
            AddHandler menu.Closed, Sub(s, args) BeginInvoke(New MethodInvoker(Sub() DisposeMenu(menu)))
            menu.Show(FileGrid, e.Location)
        End If
    End Sub

    Private Sub DisposeMenu(menu As ContextMenuStrip)
        ' The item images are gathered before the menu is disposed, then disposed one by one
        ' afterwards.
        Dim images = menu.Items.Cast(Of ToolStripItem)().Select(Function(item) item.Image).Where(Function(image) image IsNot Nothing).ToList()
        menu.Dispose()
        For Each image In images
            image.Dispose()
        Next
    End Sub

    Private Sub ClosingCenter(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled whenever ClearViewer reports False.
        If Not ClearViewer() Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' In add mode with a general folder chosen (FolderID &gt; 0), the target is a general-storage
    ''' reference to that folder. Otherwise it is the first selected file. With no target the user
    ''' is told to pick one and nothing opens. The list is refreshed after the dialog closes.
    ''' </summary>
    Private Sub OpenArchive(add As Boolean)
        Try
            Dim selected = SelectedFiles()
            Dim target As VelratoArchiveFileRef
            If Not add OrElse currentFilter.FolderID <= 0 Then
                target = selected.FirstOrDefault()
            Else
                target = New VelratoArchiveFileRef With {
                    .Storage = SilaArchiveStorageKind.General,
                    .SourceKey = "general",
                    .DocumentID = currentFilter.FolderID,
                    .DocumentType = -2147483000L
                }
            End If
            If target Is Nothing Then
                StatusLabel.Text = "حدد مجلدًا عامًا من القائمة أو ملفًا من سجل محفوظ أولًا، ثم اضغط «إضافة ملفات»."
                XtraMessageBox.Show(Me, "حدد مجلدًا عامًا من القائمة أو ملفًا من سجل محفوظ أولًا، ثم اضغط «إضافة ملفات».", "الأرشيف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Using dialog As New FrmArchiveRecord()
                dialog.ConfigureCenter(store, target)
                ' In add mode the file chooser opens as soon as the archive is ready.
                If add Then AddHandler dialog.ArchiveReady, Sub(s, args) dialog.BtnAttachment_Click(dialog, EventArgs.Empty)
                dialog.ShowDialog(Me)
            End Using
            RefreshFiles.PerformClick()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub OpenArchiveClicked(sender As Object, e As EventArgs) Handles AddFiles.Click, OpenRecordArchive.Click
        ' AddFiles opens in add mode; OpenRecordArchive opens the selected file's record archive.
        OpenArchive(sender Is AddFiles)
    End Sub

    Private Sub ManageFolderClicked(sender As Object, e As EventArgs) Handles FolderAccess.Click
        ' Does nothing unless a general folder is chosen in the current filter.
        If currentFilter.FolderID > 0 Then
            Try
                Using dialog As New FrmArchiveFolderAccess(store, currentFilter.FolderID)
                    dialog.ShowDialog(Me)
                End Using
                RefreshFiles.PerformClick()
            Catch ex As Exception
                ErrorMessage(ex)
            End Try
        End If
    End Sub

    Private Sub OriginalClicked(sender As Object, e As EventArgs) Handles OpenRecord.Click
        Dim selected = SelectedFiles()
        ' Opens only when exactly one file is chosen; several or none do nothing.
        If selected.Count = 1 Then
            Try
                SilaArchiveCenterRuntime.OpenOriginal(store, selected(0), Me)
            Catch ex As Exception
                ErrorMessage(ex)
            End Try
        End If
    End Sub

    Private Sub ViewClicked(sender As Object, e As EventArgs) Handles ToggleView.Click
        ' Any view other than Tiles switches to Tiles, and Tiles switches back to FileView.
        FileGrid.MainView = If(FileGrid.MainView IsNot Tiles, CType(Tiles, BaseView), FileView)
    End Sub

    Private Sub PreviewToggleClicked(sender As Object, e As EventArgs) Handles PreviewToggle.Click
        ' Hiding happens only when the viewer reports it was cleared; showing always succeeds.
        ' Either way the choice is saved for the next Loaded.
        If previewWanted Then
            If ClearViewer() Then
                previewWanted = False
                Registry.SetValue("HKEY_CURRENT_USER\Software\TelvaBex\Archive", "PreviewVisible", 0)
                ContentSplit.Panel1Collapsed = True
                PreviewToggle.Text = "إظهار المعاينة"
            End If
        Else
            previewWanted = True
            Registry.SetValue("HKEY_CURRENT_USER\Software\TelvaBex\Archive", "PreviewVisible", 1)
            ContentSplit.Panel1Collapsed = False
            PreviewToggle.Text = "إخفاء المعاينة"
        End If
    End Sub

    Private Sub JobsClicked(sender As Object, e As EventArgs) Handles Jobs.Click
        Try
            Using dialog As New FrmArchiveIndexJobs(store)
                dialog.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub DiagnosticsClicked(sender As Object, e As EventArgs) Handles Diagnostics.Click
        Using dialog As New FrmArchiveDiagnostics(store)
            dialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Collects current and retired thumbnails, with Distinct so a shared image is not disposed
    ''' twice. The lists and the tile cache are cleared before disposal, so nothing still refers to
    ''' a disposed image.
    ''' </summary>
    Private Sub ReleaseRowImages()
        Dim images = rows.Select(Function(row) row.Thumbnail).Concat(retiredThumbnails).Where(Function(image) image IsNot Nothing).Distinct().ToList()
        rows.Clear()
        retiredThumbnails.Clear()
        Tiles.ResetThumbnailCache()
        For Each image In images
            image.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Detaching the data source and muting list events keeps the grid from reacting to each Add.
    ''' Finally restores events and ends the update even if building a row throws.
    ''' </summary>
    Private Sub ReplaceSearchRows(files As IEnumerable(Of VelratoArchiveFileRef))
        FileGrid.BeginUpdate()
        Try
            FileGrid.DataSource = Nothing
            rows.RaiseListChangedEvents = False
            ReleaseRowImages()
            For Each file In files
                rows.Add(New SilaArchiveCenterRow(file) With {.Thumbnail = SvgBitmap.Create(FilePlaceholder).Render(New Size(72, 72), Nothing, DefaultBoolean.Default, DefaultBoolean.Default)})
            Next
            rows.RaiseListChangedEvents = True
            FileGrid.DataSource = rows
        Finally
            rows.RaiseListChangedEvents = True
            FileGrid.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Attaches a loaded thumbnail only if the form is open, the version matches generation and the
    ''' row is still listed. The old image is retired, not disposed at once. Setting the ByRef
    ''' argument to Nothing hands ownership to the row; when any check fails it stays set, so the
    ''' image remains with the caller.
    ''' </summary>
    Private Sub PublishThumbnail(row As SilaArchiveCenterRow, ByRef thumbnail As Image, version As Integer)
        If thumbnail IsNot Nothing AndAlso Not closed AndAlso version = generation Then
            Dim index = rows.IndexOf(row)
            If index >= 0 Then
                If row.Thumbnail IsNot Nothing Then retiredThumbnails.Add(row.Thumbnail)
                row.Thumbnail = thumbnail
                thumbnail = Nothing
                row.ThumbnailLoaded = True
                ' Signals a change for this one row only, so the grid redraws it with the new
                ' image.
                rows.ResetItem(index)
            End If
        End If
    End Sub

    Private Shared Function FilterKey(filter As VelratoArchiveSearchRequest) As String
        ' A null filter gives an empty key; otherwise the five fields are joined by colons, so two
        ' requests differing in any of them get different keys.
        Return If(filter Is Nothing, "", String.Join(":", New Object() {filter.Source, filter.SheetID, filter.DocumentID, filter.FolderID, filter.GroupName}))
    End Function

    ''' <summary>
    ''' Counts each active filter; whitespace-only extension text does not count. For example, an
    ''' extension plus a From date gives 2, shown as "الفلاتر (2)".
    ''' </summary>
    Private Function ActiveFilterCount() As Integer
        Dim count = 0
        If ExtensionFilter.Text.Trim().Length > 0 Then count += 1
        If FromFilter.EditValue IsNot Nothing Then count += 1
        If ToFilter.EditValue IsNot Nothing Then count += 1
        If HistoryFilter.Checked Then count += 1
        Return count
    End Function

    Private Sub UpdateFiltersCaption()
        Dim count = ActiveFilterCount()
        FiltersToggle.Text = If(count > 0, "الفلاتر (" & count.ToString() & ")", "الفلاتر")
        ' The panel is forced open while any filter is active, and FiltersToggleClicked also
        ' refuses to hide it then, so active filters are never hidden.
        If count > 0 Then Filters.Visible = True
    End Sub

    Private Sub FiltersToggleClicked(sender As Object, e As EventArgs) Handles FiltersToggle.Click
        If ActiveFilterCount() > 0 Then
            Filters.Visible = True
            Return
        End If
        Filters.Visible = Not Filters.Visible
    End Sub

    Private Sub FilterChanged(sender As Object, e As EventArgs) Handles ExtensionFilter.EditValueChanged, FromFilter.EditValueChanged, ToFilter.EditValueChanged, HistoryFilter.CheckedChanged
        ' Skipped while binding is set or before the filter controls exist. Stopping then starting
        ' searchDelay restarts its countdown from each edit.
        If Not binding AndAlso HistoryFilter IsNot Nothing AndAlso FiltersToggle IsNot Nothing AndAlso Filters IsNot Nothing Then
            UpdateFiltersCaption()
            searchDelay.Stop()
            searchDelay.Start()
        End If
    End Sub

    Private Sub DateFilterPopup(sender As Object, e As ButtonPressedEventArgs) Handles FromFilter.ButtonClick, ToFilter.ButtonClick
        DirectCast(sender, DateEdit).ShowPopup()
    End Sub

    Private Sub ReleaseCenter()
        ' The closed flag makes teardown run once. Raising generation rejects pending thumbnails,
        ' and the grid is detached before its row images are released.
        If Not closed Then
            RemoveHandler VelratoDocumentClassificationRuntime.AccessInvalidated, AddressOf ClassificationAccessInvalidated
            closed = True
            generation += 1
            searchDelay.Stop()
            searchDelay.Dispose()
            ClearViewer()
            FileGrid.DataSource = Nothing
            ReleaseRowImages()
            staging.Dispose()
        End If
    End Sub

    Private Sub RecordAudioClicked(sender As Object, e As EventArgs) Handles RecordAudio.Click
        Try
            Dim target As VelratoArchiveFileRef
            ' Unlike OpenArchive, a chosen general folder is always preferred over the selection
            ' here.
            If currentFilter.FolderID <= 0 Then
                target = SelectedFiles().FirstOrDefault()
            Else
                target = New VelratoArchiveFileRef With {
                    .Storage = SilaArchiveStorageKind.General,
                    .SourceKey = "general",
                    .DocumentID = currentFilter.FolderID,
                    .DocumentType = -2147483000L
                }
            End If
            ' The title is the focused tree node's first column, or "الأرشيف" when no node is
            ' focused.
            Dim title = If(NavigationTree.FocusedNode Is Nothing, "الأرشيف", Convert.ToString(NavigationTree.FocusedNode.GetValue(0)))
            Dim recorder = SilaArchiveAudioLauncher.Open(store, target, If(target Is Nothing, "", target.GroupName), title, Me, Nothing)
            ' The list is refreshed only while this form is neither disposed nor released.
            AddHandler recorder.RecordingSaved, Sub()
                                                    If Not IsDisposed AndAlso Not closed Then RefreshFiles.PerformClick()
                                                End Sub
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Class ArchiveBranchPage
        Public Page As Integer
    End Class

    Private Async Sub Loaded(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(SearchBox, VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.18F))
            ' A store is created only when none was already assigned.
            If store Is Nothing Then store = SilaArchiveCenterRuntime.CreateStore()
            ' Diagnostics is offered only when the store's UserID is 0.
            Diagnostics.Available = store.UserID = 0
            Dim previewVisible = Registry.GetValue("HKEY_CURRENT_USER\Software\TelvaBex\Archive", "PreviewVisible", Nothing)
            ' A missing value counts as visible, and any nonzero value also means visible.
            previewWanted = previewVisible Is Nothing OrElse Convert.ToInt32(previewVisible) <> 0
            ContentSplit.Panel1Collapsed = Not previewWanted
            PreviewToggle.Text = If(previewWanted, "إخفاء المعاينة", "إظهار المعاينة")
            ' Raised while PrepareAuto is set up in code, so handlers that check binding ignore
            ' these changes; Finally clears it even if setup throws.
            binding = True
            Try
                ' Offered only when ProgDr has an ArchivePrepareMode column and the user is UserID
                ' 0 or may create root folders.
                PrepareAuto.Available = TelvaBexModule.ProgDr IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table.Columns.Contains("ArchivePrepareMode") AndAlso (store.UserID = 0 OrElse store.CanCreateRoot())
                If PrepareAuto.Available Then PrepareAuto.Checked = SilaArchivePreparePolicy.Automatic()
            Finally
                binding = False
            End Try
            UpdateFiltersCaption()
            ' EnsureSchema runs on a worker thread, and the tree reload and search start only
            ' after it completes, one after the other.
            Await Task.Run(Sub() store.EnsureSchema())
            Await ReloadTreeAsync()
            Await SearchAsync()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

End Class
