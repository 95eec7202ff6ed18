' Builds an archive browser on the form and gates the review side of that archive.
' ShowArchiveFolder rebuilds the bound folderItems list for one folder: Nothing is the root, "" is
' the unfiled bucket, and any other value is a group path. It then restores checks, scroll
' position, navigation buttons and status text. NavigateWorkspace moves between folders with the
' folderBack and folderForward stacks, and the grid mouse and drag handlers start and accept moves
' of selected entries, using selectedGroup as the drop target. AuthorizeReview throws on any
' denied action, while Materialize and ResolveRevision turn an entry's chosen revision into a file
' on a staging path.
Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.Printing.Core
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPdfViewer
Imports DevExpress.XtraRichEdit
Imports System.Drawing.Drawing2D
Imports TelvaBex.VelratoSharedUiKit

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The root (Nothing) lists matching groups plus an unfiled pseudo-folder and no files. ""
    ''' lists only unfiled files, and a group path lists its subgroups and files. With remember
    ''' False the history stacks are left alone, because NavigateWorkspace already moves entries
    ''' between them for back and forward.
    ''' </summary>
    Private Sub ShowArchiveFolder(folder As String, Optional remember As Boolean = True)
        If FolderGrid Is Nothing OrElse disposedArchive Then Return
        ' Runs before browseFolder changes, so the view position is saved under the folder being
        ' left.
        RememberFolderPosition()
        ' Raised while the list and selection are rebuilt; the Finally block lowers it even if the
        ' rebuild throws.
        workspaceBinding = True
        Try
            ' History grows only when the grid was hidden or the folder really changes, so
            ' re-showing the same folder adds no duplicate. Any new navigation empties forward
            ' history.
            If remember AndAlso (Not FolderGrid.Visible OrElse Not String.Equals(browseFolder, folder, StringComparison.Ordinal)) Then
                folderBack.Push(browseFolder)
                folderForward.Clear()
            End If
            browseFolder = folder
            selectedGroup = folder
            previewVersion += 1
            currentEntry = Nothing
            ClearPreview()
            folderGeneration += 1
            loadingThumbnails.Clear()
            thumbnailCache.Clear()
            ' Must run before folderItems.Clear, because it walks the items that are still in the
            ' list.
            DisposeFolderThumbnails()
            ' Notifications stay off during the bulk adds; the single ResetBindings below then
            ' refreshes the grid once instead of once per Add.
            folderItems.RaiseListChangedEvents = False
            folderItems.Clear()
            Dim visibleGroups = groupNames.Where(Function(x) ArchiveMatch(x)).ToList()
            ' The unfiled bucket ("") shows files only, so the group list is emptied.
            If folder IsNot Nothing AndAlso folder = "" Then visibleGroups.Clear()
            If folder Is Nothing Then
                ' The root's extra entry has Folder "" and opens the unfiled files.
                folderItems.Add(New SilaArchiveFolderItem With {.Name = "بدون مجلد", .Folder = "", .IsFolder = True, .Description = ("ملفات غير مصنفة"), .Thumbnail = DevExpress.Utils.Svg.SvgBitmap.Create(GroupIcons(0)).Render(New Size(96, 96), Nothing, DevExpress.Utils.DefaultBoolean.Default, DevExpress.Utils.DefaultBoolean.Default)})
            End If
            For Each groupName In visibleGroups
                ' With search text present, a group is listed only if its tree node is visible;
                ' groups that have no node are always kept. The caption is the last " / " segment,
                ' so "A / B / C" shows as "C".
                If GroupSearch.Text.Trim().Length <= 0 OrElse Not groupNodes.ContainsKey(groupName) OrElse groupNodes(groupName).Visible Then folderItems.Add(New SilaArchiveFolderItem With {.Name = groupName.Split(New String() {" / "}, StringSplitOptions.None).Last(), .Folder = groupName, .IsFolder = True, .Description = ("مجلد"), .Thumbnail = DevExpress.Utils.Svg.SvgBitmap.Create(GroupIcons(0)).Render(New Size(96, 96), Nothing, DevExpress.Utils.DefaultBoolean.Default, DevExpress.Utils.DefaultBoolean.Default)})
            Next
            If folder IsNot Nothing Then
                ' Files are listed newest first, and each item's Checked copies its tree node so
                ' both places agree.
                For Each archiveItem In entries.Where(Function(y) ArchiveMatch(y, folder)).OrderByDescending(Function(x) x.SavedAt)
                    If GroupSearch.Text.Trim().Length <= 0 OrElse Not fileNodes.ContainsKey(archiveItem) OrElse fileNodes(archiveItem).Visible Then folderItems.Add(New SilaArchiveFolderItem With {.Name = archiveItem.FileName, .Description = archiveItem.FileType & " • " & archiveItem.Status, .Entry = archiveItem, .Folder = folder, .SavedAt = archiveItem.SavedAt, .Thumbnail = FolderTypeIcon(archiveItem.FileType), .Checked = fileNodes.ContainsKey(archiveItem) AndAlso fileNodes(archiveItem).Checked})
                Next
            End If
            folderItems.RaiseListChangedEvents = True
            folderItems.ResetBindings()
            ' Called after ResetBindings because the row handles are only meaningful once the grid
            ' has rebound.
            RestoreWorkspaceChecks()
            Dim savedView As Tuple(Of Integer, Integer, Integer) = Nothing
            ' The root is stored under "<root>" because a Nothing key cannot be used. Item1 is the
            ' thumbnail row to reveal, Item2 the details top row and Item3 the focused row handle.
            If folderPositions.TryGetValue(If(folder, "<root>"), savedView) Then
                FolderView.MakeRowVisible(savedView.Item1)
                FolderDetails.TopRowIndex = savedView.Item2
                CType(FolderGrid.MainView, ColumnView).FocusedRowHandle = savedView.Item3
            End If
        Finally
            workspaceBinding = False
            ' Repeated here so an exception partway through the adds does not leave list
            ' notifications switched off.
            folderItems.RaiseListChangedEvents = True
        End Try
        FolderGrid.Visible = True
        FolderGrid.BringToFront()
        EmptyPreview.Visible = folderItems.Count = 0
        If EmptyPreview.Visible Then
            EmptyPreview.Text = "المجلد فارغ" & Environment.NewLine & "اسحب الملفات هنا أو اضغط لصق"
            EmptyPreview.BringToFront()
        End If
        ' Breadcrumb text: the root shows only the archive caption, and "" shows the unfiled
        ' caption instead of an empty segment.
        WorkspacePath.Text = "الأرشيف" & If(folder Is Nothing, "", " / " & If(folder = "", "بدون مجلد", folder))
        WorkspaceBack.Enabled = folderBack.Count > 0
        WorkspaceForward.Enabled = folderForward.Count > 0
        ' Up is disabled only at the root; from "" or a top-level group it returns to the root.
        WorkspaceUp.Enabled = folder IsNot Nothing
        ArchiveStatus.Text = If(folderItems.Count <> 0, folderItems.Count.ToString() & " عنصر", "المجلد فارغ — اسحب الملفات هنا أو اضغط لصق")
        UpdatePreviewCommands()
        RefreshFolderReview()
    End Sub
    ''' <summary>
    ''' Images held in folderTypeImages are shared cache entries reused across rebuilds, so only
    ''' per-item images such as the rendered folder icons are disposed.
    ''' </summary>
    Private Sub DisposeFolderThumbnails()
        For Each item In folderItems
            If item.Thumbnail IsNot Nothing AndAlso Not folderTypeImages.Values.Contains(item.Thumbnail) Then item.Thumbnail.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Draws one 96×96 page icon per extension and caches it, so later calls with the same key
    ''' return the same Bitmap instance.
    ''' </summary>
    Private Function FolderTypeIcon(extension As String) As Image
        Dim img As Image = Nothing
        If folderTypeImages.TryGetValue(extension, img) Then Return img
        Dim bmp As New Bitmap(96, 96)
        Using g = Graphics.FromImage(bmp), outline As New Pen(Color.SteelBlue, 3), white As New SolidBrush(Color.White), blue As New SolidBrush(Color.SteelBlue), labelFont As New Font("Segoe UI", 13, FontStyle.Bold)
            g.SmoothingMode = SmoothingMode.AntiAlias
            ' The five points outline a page whose top-right corner is cut from (57,8) to (75,27);
            ' DrawLines adds the folded flap over that cut.
            Dim pts = New Point() {New Point(22, 8), New Point(57, 8), New Point(75, 27), New Point(75, 87), New Point(22, 87)}
            g.FillPolygon(white, pts)
            g.DrawPolygon(outline, pts)
            g.DrawLines(outline, New Point() {New Point(57, 8), New Point(57, 27), New Point(75, 27)})
            Dim caption = extension.TrimStart("."c).ToUpperInvariant()
            ' The caption is capped at five characters, e.g. ".markdown" becomes "MARKD" while
            ' ".pdf" becomes "PDF".
            If caption.Length > 5 Then caption = caption.Substring(0, 5)
            Using f As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(caption, labelFont, blue, New RectangleF(4, 36, 88, 34), f)
            End Using
        End Using
        ' The cache owns this bitmap, which is why DisposeFolderThumbnails skips it.
        folderTypeImages(extension) = bmp
        Return bmp
    End Function

    Private Sub NavigateWorkspace(sender As Object, e As EventArgs) Handles WorkspaceBack.Click, WorkspaceForward.Click, WorkspaceUp.Click, WorkspaceView.Click, WorkspacePath.Click
        If sender Is WorkspaceView Then
            workspaceBinding = True
            ' Toggles between the thumbnail and details views. Selection is re-applied from
            ' Checked because the newly shown view does not carry it over.
            FolderGrid.MainView = If(FolderGrid.MainView Is FolderView, CType(FolderDetails, BaseView), CType(FolderView, BaseView))
            RestoreWorkspaceChecks()
            workspaceBinding = False
            ' The caption names the view the next click will switch to.
            WorkspaceView.Text = If(FolderGrid.MainView Is FolderView, "التفاصيل", "المصغرات")
        ElseIf sender Is WorkspacePath Then
            Dim popup As New DevExpress.Utils.Menu.DXPopupMenu()
            ' Breadcrumb menu: one root entry, then one entry per segment with its cumulative
            ' path, so "A / B" yields "A" and "A / B".
            Dim root As New DevExpress.Utils.Menu.DXMenuItem("الأرشيف", Sub() ShowArchiveFolder(Nothing))
            root.ImageOptions.SvgImage = GroupIcons(0)
            root.ImageOptions.SvgImageSize = New Size(16, 16)
            popup.Items.Add(root)
            If Not String.IsNullOrEmpty(browseFolder) Then
                Dim folderPath = ""
                For Each part As String In browseFolder.Split(New String() {" / "}, StringSplitOptions.None)
                    folderPath = If(folderPath = "", part, folderPath & " / " & part)
                    ' Copied into a per-iteration local so each lambda keeps its own path;
                    ' folderPath itself is shared by the loop and ends at the full path.
                    Dim target = folderPath
                    Dim item = New DevExpress.Utils.Menu.DXMenuItem(part, Sub() ShowArchiveFolder(target))
                    item.ImageOptions.SvgImage = GroupIcons(0)
                    item.ImageOptions.SvgImageSize = New Size(16, 16)
                    popup.Items.Add(item)
                Next
            End If
            popup.ShowPopup(WorkspacePath, New Point(0, WorkspacePath.Height))
        ElseIf Not FolderGrid.Visible Then
            ShowArchiveFolder(browseFolder, False)
        ElseIf sender Is WorkspaceBack AndAlso folderBack.Count > 0 Then
            ' Back pushes the current folder onto forward history; ShowArchiveFolder is called
            ' with remember False so it does not push again.
            folderForward.Push(browseFolder)
            ShowArchiveFolder(folderBack.Pop(), False)
        ElseIf sender Is WorkspaceForward AndAlso folderForward.Count > 0 Then
            folderBack.Push(browseFolder)
            ShowArchiveFolder(folderForward.Pop(), False)
        ElseIf sender Is WorkspaceUp Then
            Dim parentFolder As String = Nothing
            ' A folder with no parent entry, or an empty parent, goes to the root.
            If browseFolder IsNot Nothing Then groupParents.TryGetValue(browseFolder, parentFolder)
            ShowArchiveFolder(If(String.IsNullOrEmpty(parentFolder), Nothing, parentFolder), True)
        End If
    End Sub

    ''' <summary>
    ''' Row i's selection follows folderItems(i).Checked, with the list index used directly as the
    ''' row handle.
    ''' </summary>
    Private Sub RestoreWorkspaceChecks()
        Dim view As ColumnView = CType(FolderGrid.MainView, ColumnView)
        view.ClearSelection()
        For i = 0 To folderItems.Count - 1
            If folderItems(i).Checked Then view.SelectRow(i)
        Next
    End Sub

    Private Sub OpenExternalMenu(sender As Object, e As ItemClickEventArgs) Handles MenuOpenExternal.ItemClick
        BtnOpen.PerformClick()
    End Sub

    Private Sub WorkspaceMouseDown(sender As Object, e As MouseEventArgs) Handles FolderGrid.MouseDown
        ' Recorded so WorkspaceDrag can measure how far the pointer has moved since the press.
        dragStart = e.Location
    End Sub

    Private Sub WorkspaceDrag(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles FolderGrid.MouseMove
        If e.Button <> MouseButtons.Left OrElse busy OrElse Not CanWrite() OrElse Not FolderGrid.Visible Then Return
        ' A drag starts only after the pointer leaves the system drag rectangle, so an ordinary
        ' click never starts one.
        If Math.Abs(e.X - dragStart.X) < SystemInformation.DragSize.Width AndAlso Math.Abs(e.Y - dragStart.Y) < SystemInformation.DragSize.Height Then Return
        ' Stops the pending click timer so the click action does not also fire once a drag begins.
        workspaceClickTimer.Stop()
        dragEntries = SelectedEntries()
        If dragEntries.Count = 0 Then Return
        Try
            ' The payload is the form itself, and the entries travel in dragEntries only for the
            ' duration of the modal DoDragDrop.
            FolderGrid.DoDragDrop(New DataObject("VelratoArchiveSelection", Me), DragDropEffects.Move)
        Finally
            dragEntries = Nothing
        End Try
    End Sub

    Private Sub WorkspaceDropOver(sender As Object, e As DragEventArgs) Handles FolderGrid.DragOver
        e.Effect = DragDropEffects.None
        If Not CanWrite() OrElse busy OrElse scanning Then Return
        Dim p = FolderGrid.PointToClient(New Point(e.X, e.Y))
        ' Hit-tests whichever view is active to find the row under the pointer.
        Dim hit = If(FolderGrid.MainView Is FolderView, CType(FolderView.CalcHitInfo(p).RowHandle, Integer), FolderDetails.CalcHitInfo(p).RowHandle)
        Dim item = TryCast(CType(FolderGrid.MainView, ColumnView).GetRow(hit), SilaArchiveFolderItem)
        ' Dropping on a folder row targets that folder, and anywhere else targets the current
        ' folder. At the root's empty space selectedGroup is Nothing, so the drop is refused.
        selectedGroup = If(item IsNot Nothing AndAlso item.IsFolder, item.Folder, browseFolder)
        ' Accepts only a drag whose payload is this same form instance.
        If selectedGroup IsNot Nothing AndAlso e.Data.GetDataPresent("VelratoArchiveSelection") AndAlso ReferenceEquals(e.Data.GetData("VelratoArchiveSelection"), Me) Then e.Effect = DragDropEffects.Move
    End Sub

    Private Sub WorkspaceKeys(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles FolderGrid.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        ' The key is consumed so the grid does not also move focus before the focused item opens.
        e.Handled = True
        e.SuppressKeyPress = True
        OpenWorkspaceItem(TryCast(CType(FolderGrid.MainView, ColumnView).GetFocusedRow(), SilaArchiveFolderItem), True)
    End Sub

    Private Sub RememberNoteDraft()
        ' A negative reviewFile means no file is under review, so there is nothing to store.
        If reviewFile < 0 Then Return
        ' Empty text discards any stored draft rather than saving an empty one.
        If NoteInput.Text.Length = 0 Then
            noteDrafts.Remove(reviewFile)
            Return
        End If
        noteDrafts(reviewFile) = New ArchiveNoteDraft() With {.Body = NoteInput.Text, .Request = noteRequest, .Identity = noteIdentity, .Reply = noteReplyId, .Operation = noteOperation, .Sequence = noteSequence}
    End Sub

    ''' <summary>
    ''' Throws on the first failed check and returns normally when allowed. Read needs only the
    ''' context, center, user and mode gates. Other actions also need saved context and a
    ''' permission: Edit needs ChArchiveEdit, Moderate needs ChArchiveModerate, and anything else
    ''' needs ChArchiveComment.
    ''' </summary>
    Private Sub AuthorizeReview(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, action As String)
        EnsureContext(False)
        AuthorizeCenter(c, tx, action)
        Dim actor = MedicalClinicalSql.UserNo()
        ' The session user must still be the user the review store was opened for.
        If actor <> archiveStore.UserForReview Then Throw New UnauthorizedAccessException("تغير مستخدم الجلسة.")
        If action <> "Read" AndAlso Not HasSavedRecordContext() Then Throw New InvalidOperationException("احفظ السجل أولًا.")
        If serviceArchiveEnabled Then
            Dim serviceClosed = MedicalServiceExecutionService.AuthorizeArchiveReview(c, tx, scopedService, actor, action)
            ' A read-only service refuses every non-Read action except Comment on a closed
            ' service. That case is settled by the addendum permission below and never reaches the
            ' general permission check.
            If action <> "Read" AndAlso serviceReadOnly AndAlso (Not serviceClosed OrElse action <> "Comment") Then Throw New UnauthorizedAccessException("الأرشيف للقراءة فقط.")
            If serviceClosed AndAlso action = "Comment" Then
                If SilaArchiveReviewStore.HasPermission(c, tx, actor, "ChArchiveAddendum") Then Return
                Throw New UnauthorizedAccessException("لا تملك صلاحية التعقيب على الخدمة المغلقة.")
            End If
        Else
            ' Without service scoping, form access and the document flag decide the mode instead.
            If Not GlobalVariables.FormAccess(CStr(Me.Tag), False) Then Throw New UnauthorizedAccessException("الأرشيف غير متاح.")
            If action <> "Read" AndAlso IsDocumentDon Then Throw New UnauthorizedAccessException("الأرشيف للقراءة فقط.")
        End If
        If action = "Read" Then Return
        Dim permission = If(action = "Edit", "ChArchiveEdit", If(action = "Moderate", "ChArchiveModerate", "ChArchiveComment"))
        If Not SilaArchiveReviewStore.HasPermission(c, tx, actor, permission) Then Throw New UnauthorizedAccessException("لا تملك صلاحية هذا الإجراء في الأرشيف.")
    End Sub

    ''' <summary>
    ''' Uses the revision chosen for the entry, or otherwise the first row returned by
    ''' ReadRevisions. Guid.Empty means the original file. It also fills in the entry's revision
    ''' number and caption for display.
    ''' </summary>
    Private Function Materialize(entry As SilaArchiveEntry) As String
        Dim revision As Guid
        ' Entries not yet saved (IDNumber ≤ 0), or a review store that is not ready, fall back to
        ' the original file.
        If Not reviewReady OrElse entry.IDNumber <= 0 Then Return MaterializeOriginal(entry)
        Dim revisions = reviewStore.ReadRevisions(entry.IDNumber)
        If Not selectedRevisions.TryGetValue(entry.IDNumber, revision) Then revision = If(revisions.Rows.Count = 0, Guid.Empty, CType(revisions.Rows(0)("RevisionID"), Guid))
        entry.ResolvedRevision = revision
        If revision = Guid.Empty Then
            entry.RevisionNumber = 0
            entry.RevisionCaption = "الأصل"
            Return MaterializeOriginal(entry)
        End If
        Dim row = revisions.AsEnumerable().FirstOrDefault(Function(x) CType(x("RevisionID"), Guid) = revision)
        ' A remembered choice that is no longer in the revision list fails here instead of
        ' silently showing the original.
        If row Is Nothing Then Throw New IOException("الإصدار المختار لم يعد متاحًا.")
        entry.RevisionNumber = CLng(row("VersionNumber"))
        ' CreatedAt is treated as UTC and shown in local time.
        entry.RevisionCaption = "إصدار " & entry.RevisionNumber.ToString() & " — " & CStr(row("UserName")) & " — " & DateTime.SpecifyKind(CDate(row("CreatedAt")), DateTimeKind.Utc).ToLocalTime().ToString("yyyy/MM/dd HH:mm")
        ' The lock makes concurrent calls for one revision write the file once. A cached path is
        ' reused only while that file still exists, and a missing file is written to a fresh path.
        SyncLock revisionPaths
            Dim cached As String = Nothing
            If revisionPaths.TryGetValue(revision, cached) AndAlso File.Exists(cached) Then Return cached
            Dim revisionPath = staging.NewPath(CStr(row("FileName")))
            reviewStore.MaterializeRevision(entry.IDNumber, revision, revisionPath)
            revisionPaths(revision) = revisionPath
            Return revisionPath
        End SyncLock
    End Function

    Private Sub ResetNoteAction()
        ' New request and identity Guids make the next save a separate Add, not a repeat of the
        ' previous action.
        noteRequest = Guid.NewGuid()
        noteIdentity = Guid.NewGuid()
        noteReplyId = Guid.Empty
        noteOperation = "Add"
        noteSequence = 0
        NoteSave.Text = "إضافة ملاحظة"
    End Sub

    Private Sub NoteKeys(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles NoteInput.KeyDown
        ' Ctrl+Enter saves, while a plain Enter still goes into the note text.
        If e.Control AndAlso e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            NoteSave.PerformClick()
        End If
    End Sub

    Private Sub NoteDisplay(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles NotesView.CustomColumnDisplayText, EventsView.CustomColumnDisplayText
        If e.Column.FieldName = "Operation" Then
            ' Operation codes map to display labels, and any unlisted code keeps its raw text.
            Select Case Convert.ToString(e.Value)
                Case "Add" : e.DisplayText = "ملاحظة"
                Case "Edit" : e.DisplayText = "معدّلة"
                Case "Hide" : e.DisplayText = "مخفية"
                Case "Addendum" : e.DisplayText = "تعقيب إضافي"
            End Select
        ElseIf e.Column.FieldName = "CreatedAt" AndAlso TypeOf e.Value Is Date Then
            ' Stored times are treated as UTC and shown in local time, in the same format as
            ' revision captions.
            e.DisplayText = DateTime.SpecifyKind(CDate(e.Value), DateTimeKind.Utc).ToLocalTime().ToString("yyyy/MM/dd HH:mm")
        End If
    End Sub

    Private Function RevisionChoice(entry As SilaArchiveEntry, rows As DataTable) As Guid
        Dim revision As Guid
        ' Same rule as Materialize: the remembered choice first, else the first row, else
        ' Guid.Empty for the original.
        If Not selectedRevisions.TryGetValue(entry.IDNumber, revision) Then revision = If(rows.Rows.Count = 0, Guid.Empty, CType(rows.Rows(0)("RevisionID"), Guid))
        Return revision
    End Function

    ''' <summary>
    ''' Unlike Materialize this does not cache: every call writes to a new staging path. The recipe
    ''' returned by MaterializeRevision is passed back through ByRef and stays "" for the original.
    ''' First throws if the revision is not among the rows.
    ''' </summary>
    Private Function ResolveRevision(entry As SilaArchiveEntry, revision As Guid, rows As DataTable, ByRef recipe As String) As String
        recipe = ""
        If revision = Guid.Empty Then Return MaterializeOriginal(entry)
        Dim row = rows.AsEnumerable().First(Function(x) CType(x("RevisionID"), Guid) = revision)
        Dim targetPath = staging.NewPath(CStr(row("FileName")))
        recipe = reviewStore.MaterializeRevision(entry.IDNumber, revision, targetPath)
        Return targetPath
    End Function
End Class
