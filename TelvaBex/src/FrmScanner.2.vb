' The partial form class ties a scanner form to an archive center store, drives command visibility
' from folder rights, settles per-file preparation before saving, offers phone upload, and wires
' the folder workspace grid. ConfigureCenter must run before the archive opens. It fills
' centerStore, centerReference, centerRights and the Temp document fields, which the availability,
' authorization and filtering methods read afterwards. In the workspace, single clicks are held
' back by a timer and acted on only when it ticks. Selection and checkbox changes in either view
' are copied into folderItems and the matching fileNodes, and then the summary and preview
' commands are refreshed.
Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents MenuDelete, MenuDeleteAll As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' True only when a store exists, the document ID is positive, and either the type is positive
    ''' or the storage is a service record whose type equals the fixed negative value. Because
    ''' AndAlso short-circuits, callers that test this first can then dereference archiveStore.
    ''' </summary>
    Private Function HasSavedRecordContext() As Boolean
        Return archiveStore IsNot Nothing AndAlso
               TempDocumentID > 0 AndAlso
               (TempDocumentType > 0 OrElse (archiveStore.StorageKind = SilaArchiveStorageKind.ServiceRecord AndAlso TempDocumentType = (-2147483000)))
    End Function

    Private Sub ChooseBatchPreparation()
        ' Nothing is asked while a scan is running or when the form is only an embedded preview.
        If scanning OrElse centerPreviewOnly Then Return

        ' Pending means unsaved (IDNumber 0) and not yet decided. Every branch below sets
        ' PreparationChosen, so no entry is asked about twice.
        Dim pendingContent = entries _
            .Where(Function(file) file.IDNumber = 0 AndAlso Not file.PreparationChosen) _
            .ToList()
        If pendingContent.Count = 0 Then Return

        ' Under the automatic policy, each file the audio player supports gets PrepareContent
        ' False and every other file gets True, with no dialog shown.
        If SilaArchivePreparePolicy.Automatic() Then
            For Each file In pendingContent
                file.PrepareContent = Not VelratoArchiveAudioPlayer.Supports(file.FileName)
                file.PreparationChosen = True
            Next
            Return
        End If

        ' The dialog receives a deferred check for full-text availability. It uses centerStore
        ' when set, otherwise a store from the runtime, and opens a connection only if the dialog
        ' calls the function.
        Using dialog As New FrmArchivePrepareBatch(
            pendingContent,
            Function() As Boolean
                Using connection = If(centerStore, SilaArchiveCenterRuntime.CreateStore()).OpenConnection()
                    Return SilaArchiveCenterSchema.FullTextAvailable(connection)
                End Using
            End Function)
            ' On cancel, every pending file is marked decided with no preparation, so the batch is
            ' not offered again.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                For Each file In pendingContent
                    file.PrepareContent = False
                    file.PreparationChosen = True
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Throws InvalidOperationException once an archive store, any entry or a center store already
    ''' exists, so this must be called before the archive is opened.
    ''' </summary>
    Public Sub ConfigureCenter(store As VelratoArchiveCenterStore, reference As VelratoArchiveFileRef, Optional previewOnly As Boolean = False)
        If archiveStore IsNot Nothing OrElse entries.Count > 0 OrElse centerStore IsNot Nothing Then
            Throw New InvalidOperationException("Configure before opening the archive.")
        End If
        If store Is Nothing OrElse reference Is Nothing Then Throw New ArgumentNullException("Archive context")

        ' For general storage the reference is replaced by the store's own copy read with View
        ' rights, and a linked service loads its execution context. Other storage kinds are
        ' instead authorized for Read in scope.
        If reference.Storage = SilaArchiveStorageKind.General Then
            reference = store.ReadFile(reference, SilaArchiveFolderRights.View)
            If reference.ServiceID <> Guid.Empty Then
                ConfigureService(MedicalServiceExecutionService.LoadContext(store.ConnectionString, reference.ServiceID, store.UserID), False)
            End If
        Else
            Using connection = store.OpenConnection()
                store.AuthorizeScope(connection, Nothing, reference, "Read")
            End Using
        End If
        centerStore = store
        centerReference = reference
        centerPreviewOnly = previewOnly
        ' ArchiveSourceKey is taken only for general storage and only when the key matches a
        ' registered source definition, ignoring case.
        If reference.Storage = SilaArchiveStorageKind.General AndAlso
           SilaArchiveSourceRegistry.Definitions().Any(Function(item) String.Equals(item.Key, reference.SourceKey, StringComparison.OrdinalIgnoreCase)) Then
            ArchiveSourceKey = reference.SourceKey
        End If

        ' General storage takes the effective folder rights. Other storage probes Edit access by
        ' reading the file, and if that read throws, rights are limited to View and Export.
        If reference.Storage = SilaArchiveStorageKind.General Then
            centerRights = store.EffectiveFolderRights(reference.DocumentID)
        Else
            Try
                store.ReadFile(reference, SilaArchiveFolderRights.Edit)
            Catch
                centerRights = SilaArchiveFolderRights.View Or SilaArchiveFolderRights.Export
            End Try
        End If

        TempDocumentID = reference.DocumentID
        TempDocumentType = reference.DocumentType
        ' General storage gets a fixed title string. Other storage shows the source and sheet
        ' names joined by a slash.
        TempLblTitel = If(reference.Storage = SilaArchiveStorageKind.General, "الأرشيف العام", $"{reference.SourceName} / {reference.SheetName}")
        ' A positive file ID records the requested revision for that file in selectedRevisions.
        If reference.FileID > 0 Then selectedRevisions(reference.FileID) = reference.RevisionID
        If previewOnly Then InitializeCenterPreviewLayout()
    End Sub

    ''' <summary>
    ''' Turns the form into a borderless child control that fills its host, hiding the side panel,
    ''' title, actions and navigation and collapsing the first root row to zero height.
    ''' </summary>
    Private Sub InitializeCenterPreviewLayout()
        TopLevel = False
        FormBorderStyle = FormBorderStyle.None
        Dock = DockStyle.Fill
        MinimumSize = New Size(350, 260)
        ArchiveSplit.Panel2Collapsed = True
        ArchiveTitle.Visible = False
        ArchiveActions.Visible = False
        WorkspaceNavigation.Visible = False
        ArchiveRoot.RowStyles(0).SizeType = SizeType.Absolute
        ArchiveRoot.RowStyles(0).Height = 0
    End Sub

    ''' <summary>
    ''' Does nothing without a center store. Capture and save buttons need the Add right and no
    ''' preview mode, export-type buttons need Export, workspace editing needs Edit, and both delete
    ''' menus need Delete.
    ''' </summary>
    Private Sub ApplyCenterAvailability()
        If centerStore Is Nothing Then Return

        Dim canAdd = (centerRights And SilaArchiveFolderRights.Add) <> 0
        Dim canEdit = (centerRights And SilaArchiveFolderRights.Edit) <> 0
        Dim canExport = (centerRights And SilaArchiveFolderRights.Export) <> 0
        For Each button In {BtnRecordAudio, BtnAttachment, BtnPaste, BtnScanMulti, BtnVelratoScanner, BtnSave}
            button.Visible = canAdd AndAlso Not centerPreviewOnly
        Next
        For Each button In {BtnExport, BtnCopy, BtnPrint, BtnOpen, BtnWhatsApp}
            button.Visible = canExport
        Next
        WorkspaceEdit.Visible = canEdit
        MenuDelete.Visibility = If((centerRights And SilaArchiveFolderRights.Delete) <> 0, BarItemVisibility.Always, BarItemVisibility.Never)
        MenuDeleteAll.Visibility = MenuDelete.Visibility

        ' Group create, child, rename, delete and apply buttons are always hidden for general
        ' storage.
        If centerReference.Storage = SilaArchiveStorageKind.General Then
            BtnGroupNew.Visible = False
            BtnGroupChild.Visible = False
            BtnGroupRename.Visible = False
            BtnGroupDelete.Visible = False
            BtnApplyGroup.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Without a center store no check is made. With one, the scope check runs on the caller's
    ''' connection and transaction.
    ''' </summary>
    Private Sub AuthorizeCenter(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, action As String)
        If centerStore IsNot Nothing Then centerStore.AuthorizeScope(c, tx, centerReference, action)
    End Sub

    ''' <summary>
    ''' Opens its own connection for the Export check, and any authorization exception reaches the
    ''' caller.
    ''' </summary>
    Private Sub DemandCenterExport()
        If centerStore Is Nothing Then Return
        Using connection = centerStore.OpenConnection()
            AuthorizeCenter(connection, Nothing, "Export")
        End Using
    End Sub

    ''' <summary>
    ''' Keeps rows whose IDNumber is in the store's allowed set; without a center store the same
    ''' list comes back unfiltered.
    ''' </summary>
    Private Function FilterCenterFiles(rows As List(Of SilaArchiveEntry)) As List(Of SilaArchiveEntry)
        If centerStore Is Nothing Then Return rows
        Dim allowed = centerStore.AllowedRecordFiles(centerReference)
        Return rows.Where(Function(file) allowed.Contains(file.IDNumber)).ToList()
    End Function

    ''' <summary>
    ''' Visible only for a saved record that is neither a service archive nor service-record
    ''' storage. Under a center store it also needs the Add right and no preview mode.
    ''' </summary>
    Private Sub ApplyPhoneUploadAvailability(write As Boolean)
        BtnPhoneUpload.Visible = phoneUploadAvailable AndAlso
            HasSavedRecordContext() AndAlso
            Not IsDocumentDon AndAlso
            Not serviceArchiveEnabled AndAlso
            archiveStore.StorageKind <> SilaArchiveStorageKind.ServiceRecord AndAlso
            (centerStore Is Nothing OrElse ((centerRights And SilaArchiveFolderRights.Add) <> 0 AndAlso Not centerPreviewOnly))
        ' Enabled additionally requires write access; a hidden button is never enabled.
        BtnPhoneUpload.Enabled = BtnPhoneUpload.Visible AndAlso write
    End Sub

    Private Sub PhoneUploadClicked(sender As Object, e As EventArgs) Handles BtnPhoneUpload.Click
        Try
            ' The context is ensured before the dialog opens, and the list is refreshed only when
            ' at least one file was received.
            EnsureContext(True)
            Using dialog As New FrmArchivePhoneUpload(TempDocumentType, TempDocumentID, ArchiveSourceKey, TempLblTitel)
                dialog.ShowDialog(Me)
                If dialog.ReceivedCount > 0 Then RefreshClicked(Nothing, EventArgs.Empty)
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Positions are keyed by the current folder, or "&lt;root&gt;" when none is open. Each key
    ''' stores the tile view's top item, the details view's top row and the focused row handle.
    ''' </summary>
    Private Sub RememberFolderPosition()
        If FolderGrid IsNot Nothing AndAlso FolderGrid.Visible Then
            folderPositions(If(browseFolder, "<root>")) = Tuple.Create(FolderView.TopLeftItemIndex, FolderDetails.TopRowIndex, DirectCast(FolderGrid.MainView, ColumnView).FocusedRowHandle)
        End If
    End Sub

    Private Sub WireWorkspace()
        FolderGrid.DataSource = folderItems

        AddHandler workspaceClickTimer.Tick, AddressOf WorkspaceSingleClick
        ' Thumbnails load lazily as each tile is drawn.
        AddHandler FolderView.CustomDrawItem, Sub(sender, e) LoadFolderThumbnail(TryCast(FolderView.GetRow(e.RowHandle), SilaArchiveFolderItem))
        AddHandler FolderView.ItemClick, Sub(sender, e)
                                             ' Only a plain left click outside the item's checkbox
                                             ' is queued, so checkbox toggles and modified clicks
                                             ' never open items.
                                             If e.MouseInfo.Button = MouseButtons.Left AndAlso
                                                Not e.ItemInfo.CheckBoxBounds.Contains(e.MouseInfo.Location) AndAlso
                                                ModifierKeys = Keys.None Then
                                                 QueueWorkspaceClick(TryCast(FolderView.GetFocusedRow(), SilaArchiveFolderItem))
                                             End If
                                         End Sub
        AddHandler FolderView.ItemDoubleClick, Sub(sender, e)
                                                   If e.MouseInfo.Button = MouseButtons.Left AndAlso
                                                      Not e.ItemInfo.CheckBoxBounds.Contains(e.MouseInfo.Location) AndAlso
                                                      ModifierKeys = Keys.None Then
                                                       OpenWorkspaceItem(TryCast(FolderView.GetFocusedRow(), SilaArchiveFolderItem), True)
                                                   End If
                                               End Sub
        AddHandler FolderDetails.RowClick, Sub(sender, e)
                                               If e.Button = MouseButtons.Left AndAlso
                                                  ModifierKeys = Keys.None AndAlso
                                                  FolderDetails.CalcHitInfo(e.Location).InRowCell Then
                                                   ' The details view tells single from double clicks
                                                   ' by the click count rather than by a separate
                                                   ' double-click event.
                                                   If e.Clicks = 2 Then
                                                       OpenWorkspaceItem(TryCast(FolderDetails.GetRow(e.RowHandle), SilaArchiveFolderItem), True)
                                                   Else
                                                       QueueWorkspaceClick(TryCast(FolderDetails.GetRow(e.RowHandle), SilaArchiveFolderItem))
                                                   End If
                                               End If
                                           End Sub
        AddHandler FolderView.SelectionChanged, Sub(sender, e) SyncWorkspaceSelection(FolderView)
        AddHandler FolderDetails.SelectionChanged, Sub(sender, e) SyncWorkspaceSelection(FolderDetails)
        AddHandler FolderView.CellValueChanged, Sub(sender, e)
                                                         ' Programmatic updates during workspaceBinding and
                                                         ' edits to other columns are ignored. A checkbox
                                                         ' change mirrors into row selection and the file's
                                                         ' tree node.
                                                         If workspaceBinding OrElse e.Column.FieldName <> "Checked" Then Return
                                                         If CBool(e.Value) Then
                                                             FolderView.SelectRow(e.RowHandle)
                                                         Else
                                                             FolderView.UnselectRow(e.RowHandle)
                                                         End If
                                                         Dim item = TryCast(FolderView.GetRow(e.RowHandle), SilaArchiveFolderItem)
                                                         If item IsNot Nothing AndAlso item.Entry IsNot Nothing AndAlso fileNodes.ContainsKey(item.Entry) Then
                                                             fileNodes(item.Entry).Checked = CBool(e.Value)
                                                         End If
                                                         UpdateTreeSelectionSummary()
                                                         UpdatePreviewCommands()
                                                     End Sub
    End Sub

    ''' <summary>
    ''' Skipped when the grid is hidden or being bound. Otherwise the group selection is cleared and
    ''' every item's Checked flag and tree node are rebuilt from the view's selected rows.
    ''' </summary>
    Private Sub SyncWorkspaceSelection(view As ColumnView)
        If Not FolderGrid.Visible OrElse workspaceBinding Then Return
        GroupList.Selection.Clear()
        Dim selected = view.GetSelectedRows() _
            .Select(Function(rowHandle) TryCast(view.GetRow(rowHandle), SilaArchiveFolderItem)) _
            .Where(Function(item) item IsNot Nothing AndAlso item.Entry IsNot Nothing) _
            .Select(Function(item) item.Entry) _
            .ToList()
        For Each item In folderItems
            If item.Entry IsNot Nothing AndAlso fileNodes.ContainsKey(item.Entry) Then
                item.Checked = selected.Contains(item.Entry)
                fileNodes(item.Entry).Checked = item.Checked
            End If
        Next
        UpdateTreeSelectionSummary()
        UpdatePreviewCommands()
    End Sub

    ''' <summary>
    ''' Restarting the timer means only the most recently clicked item is handled when it ticks.
    ''' </summary>
    Private Sub QueueWorkspaceClick(item As SilaArchiveFolderItem)
        pendingWorkspaceItem = item
        workspaceClickTimer.Stop()
        workspaceClickTimer.Start()
    End Sub

    ''' <summary>
    ''' Folders are not opened by a single click. Files open with the flag set to False, unlike the
    ''' True used for double clicks.
    ''' </summary>
    Private Sub WorkspaceSingleClick(sender As Object, e As EventArgs)
        workspaceClickTimer.Stop()
        If pendingWorkspaceItem IsNot Nothing AndAlso Not pendingWorkspaceItem.IsFolder Then
            OpenWorkspaceItem(pendingWorkspaceItem, False)
        End If
    End Sub
End Class
