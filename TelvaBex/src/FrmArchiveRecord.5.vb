' Manages the archive form's center-store context and its folder chips and menus. ConfigureCenter
' must run before any archive is opened: it resolves and authorizes the file reference and records
' the rights and document identity that HasSavedRecordContext, ApplyCenterAvailability,
' FilterCenterFiles and the export check later read. UpdateChips rebuilds the folder filter bar
' from groupNames and the entries' normalized groups, and chip clicks set currentFilter, which
' ApplyFilter and UpdateDescription then use. BuildMoveMenu rebuilds the move-to submenu from
' groupNames each time the groups menu opens, and ChooseBatchPreparation decides for each new file
' whether its content is prepared.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraRichEdit
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.CompilerServices

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    Public Event ArchiveReady As EventHandler

#Region "Selected Menu"

#End Region
#Region "Properties"
    ''' <summary>
    ''' True only when a store is open, a document ID is set, and either the type is positive or,
    ''' for general storage, the type equals the one fixed negative value checked here.
    ''' </summary>
    Private Function HasSavedRecordContext() As Boolean
        Return archiveStore IsNot Nothing AndAlso TempDocumentID > 0 AndAlso (TempDocumentType > 0 OrElse archiveStore.StorageKind = SilaArchiveStorageKind.General AndAlso TempDocumentType = -2147483000)
    End Function
#End Region
#Region "Show"
    ''' <summary>
    ''' Does nothing while scanning; only files not yet saved (IDNumber 0) and not yet decided are
    ''' considered.
    ''' </summary>
    Private Sub ChooseBatchPreparation()
        If scanning Then Return
        Dim pending = entries.Where(Function(file) file.IDNumber = 0 AndAlso Not file.PreparationChosen).ToList()
        If pending.Count = 0 Then Return
        If SilaArchivePreparePolicy.Automatic() Then
            For Each item In pending
                ' In automatic mode, preparation is turned on for each pending file the audio
                ' player cannot handle, so supported audio files stay unprepared.
                item.PrepareContent = Not VelratoArchiveAudioPlayer.Supports(item.FileName)
                item.PreparationChosen = True
            Next
            Return
        End If
        ' The dialog receives a callback that opens a connection on centerStore, or on a newly
        ' created store when none is configured, to report whether full-text search is available.
        Using dlg As New FrmArchivePrepareBatch(pending, Function()
                                                             Using c = If(centerStore, SilaArchiveCenterRuntime.CreateStore()).OpenConnection()
                                                                 Return SilaArchiveCenterSchema.FullTextAvailable(c)
                                                             End Using
                                                         End Function)
            ' Cancelling still marks each pending file as decided with preparation off, so those
            ' files are not offered again.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then
                For Each item In pending
                    item.PrepareContent = False
                    item.PreparationChosen = True
                Next
                Return
            End If
        End Using
    End Sub
    Public Sub ConfigureCenter(store As VelratoArchiveCenterStore, reference As VelratoArchiveFileRef)
        ' Throws if an archive, entries or a previous store already exist, so the context can be
        ' set only once and before loading.
        If archiveStore IsNot Nothing OrElse entries.Count > 0 OrElse centerStore IsNot Nothing Then Throw New InvalidOperationException("Configure before opening the archive.")
        If store Is Nothing OrElse reference Is Nothing Then Throw New ArgumentNullException("Archive context")
        ' Source references are re-read with view rights and replaced by the returned reference,
        ' and a linked service loads its context; other storage kinds get a Read authorization on
        ' a short-lived connection.
        If reference.Storage = SilaArchiveStorageKind.Source Then
            reference = store.ReadFile(reference, SilaArchiveFolderRights.View)
            If reference.ServiceID <> Guid.Empty Then
                ConfigureService(MedicalServiceExecutionService.LoadContext(store.ConnectionString, reference.ServiceID, store.UserID), False)
            End If
        Else
            Using c = store.OpenConnection()
                store.AuthorizeScope(c, Nothing, reference, "Read")
            End Using
        End If
        centerStore = store
        centerReference = reference
        ' ArchiveSourceKey is set only when the source key matches a registered definition.
        If reference.Storage = SilaArchiveStorageKind.Source AndAlso SilaArchiveSourceRegistry.Definitions().Any(Function(item) item.Key = reference.SourceKey) Then
            ArchiveSourceKey = reference.SourceKey
        End If
        ' General storage takes its rights from the folder; for other kinds, a failing edit-level
        ' read downgrades the rights to view plus export.
        If reference.Storage = SilaArchiveStorageKind.General Then
            centerRights = store.EffectiveFolderRights(reference.DocumentID)
        Else
            Try
                store.ReadFile(reference, SilaArchiveFolderRights.Edit)
            Catch
                centerRights = SilaArchiveFolderRights.View Or SilaArchiveFolderRights.Export
            End Try
        End If
        ' These fields feed HasSavedRecordContext: for example, a general reference with a
        ' positive document ID and a positive type passes it.
        TempDocumentID = reference.DocumentID
        TempDocumentType = reference.DocumentType
        TempLblTitel = If(reference.Storage = SilaArchiveStorageKind.General, "الأرشيف العام", reference.SourceName + " / " + reference.SheetName)
        ' Records the revision the reference points at for that file ID, replacing any earlier
        ' choice for it.
        If reference.FileID > 0 Then selectedRevisions(reference.FileID) = reference.RevisionID
    End Sub
    ''' <summary>
    ''' Returns without changes when no center store is configured, leaving the form's normal
    ''' controls as they are.
    ''' </summary>
    Private Sub ApplyCenterAvailability()
        If centerStore Is Nothing Then Return
        Dim canAddFile = (centerRights And SilaArchiveFolderRights.Add) <> 0
        Dim canEditFile = (centerRights And SilaArchiveFolderRights.Edit) <> 0
        Dim canExportFile = (centerRights And SilaArchiveFolderRights.Export) <> 0
        ' Add buttons are only ever hidden here: a button already hidden stays hidden even with
        ' Add rights.
        For Each addButton In New SimpleButton() {BtnRecordAudio, BtnAttachment, BtnPaste, BtnScanMulti, BtnVelratoScanner, BtnPhoneUpload}
            addButton.Visible = addButton.Visible AndAlso canAddFile
        Next
        Preview.AllowExport = canExportFile
        For Each item In New BarButtonItem() {MenuExport, MenuCopy, MenuPrint, MenuOpenExternal, MenuWhatsApp}
            item.Visibility = If(canExportFile, BarItemVisibility.Always, BarItemVisibility.Never)
        Next
        MenuEdit.Visibility = If(canEditFile, BarItemVisibility.Always, BarItemVisibility.Never)
        MenuDelete.Visibility = If((centerRights And SilaArchiveFolderRights.Delete) <> 0, BarItemVisibility.Always, BarItemVisibility.Never)
        MenuDeleteAll.Visibility = MenuDelete.Visibility
        ' Folder management is hidden entirely for general storage.
        If centerReference.Storage = SilaArchiveStorageKind.General Then
            BtnGroups.Visible = False
            For Each item In New BarItem() {MenuGroupNew, MenuGroupChild, MenuGroupRename, MenuGroupDelete, MenuMoveTo}
                item.Visibility = BarItemVisibility.Never
            Next
        End If
    End Sub
    ''' <summary>
    ''' No-op without a center store, so callers can authorize unconditionally inside their own
    ''' connection and transaction.
    ''' </summary>
    Private Sub AuthorizeCenter(c As SqlConnection, tx As SqlTransaction, action As String)
        If centerStore IsNot Nothing Then centerStore.AuthorizeScope(c, tx, centerReference, action)
    End Sub
    Private Sub DemandCenterExport()
        If centerStore Is Nothing Then Return
        ' Runs the Export authorization on its own connection, with no transaction.
        Using c = centerStore.OpenConnection()
            AuthorizeCenter(c, Nothing, "Export")
        End Using
    End Sub
    Private Function FilterCenterFiles(rows As List(Of SilaArchiveEntry)) As List(Of SilaArchiveEntry)
        If centerStore Is Nothing Then Return rows
        ' The allowed set is fetched once per call and reused for every row.
        Dim allowed = centerStore.AllowedRecordFiles(centerReference)
        ' A file is kept only if the store allows its ID for this reference and it is not a license
        ' document.
        Return rows.Where(Function(item) allowed.Contains(item.IDNumber) AndAlso Not IsLicenseDocument(item)).ToList()
    End Function
    ''' <summary>
    ''' Tries an Arabic (Libya) culture comparer that is case-sensitive, since ignoreCase is False,
    ''' and falls back to the current culture if that culture cannot be created.
    ''' </summary>
    Private Shared Function CreateFolderNameComparer() As IComparer(Of String)
        Try
            Return StringComparer.Create(Globalization.CultureInfo.GetCultureInfo("ar-LY"), False)
        Catch
            Return StringComparer.CurrentCulture
        End Try
    End Function
    Friend Sub UpdateChips()
        ' The updatingChips flag guards against re-entry and also makes ChipClicked ignore clicks
        ' raised while chips are rebuilt.
        If FolderChips Is Nothing OrElse updatingChips OrElse disposedArchive Then Return
        updatingChips = True
        Try
            ' Iterates backwards because removing a control shifts later indexes; ChipAll is kept
            ' and reused, and every other chip is disposed.
            For i = FolderChips.Controls.Count - 1 To 0 Step -1
                Dim chip = TryCast(FolderChips.Controls(i), CheckButton)
                If chip IsNot Nothing AndAlso chip IsNot ChipAll Then
                    FolderChips.Controls.Remove(chip)
                    chip.Dispose()
                End If
            Next
            ChipAll.Text = "الكل (" + entries.Count.ToString() + ")"
            ChipAll.Checked = currentFilter Is Nothing
            ' The folder list is the union of groupNames and the non-empty normalized groups of
            ' entries, without duplicates, sorted with FolderNameComparer; for example, groupNames
            ' {B} with entries in A, in B and in no folder gives chips A and B.
            Dim folders = groupNames.Union(entries.Select(Function(x) VelratoArchiveGroups.Normalize(x.FileGroup)).Where(Function(x) x.Length > 0)). _
                OrderBy(Function(x) x, FolderNameComparer).ToList()
            Dim chips As New List(Of CheckButton)()
            For Each folder In folders
                Dim current = folder
                Dim chip = CreateFolderChip(current)
                chip.Text = ChipCaption(current) + " (" + entries.Where(Function(x) VelratoArchiveGroups.Normalize(x.FileGroup) = current).Count().ToString() + ")"
                chip.Checked = currentFilter = current
                chips.Add(chip)
                FolderChips.Controls.Add(chip)
            Next
            ' The no-folder chip appears only when at least one named folder exists; its filter
            ' value is the empty string, distinct from Nothing, which means all.
            If folders.Count > 0 Then
                Dim unfiled = CreateFolderChip("")
                unfiled.Text = "بدون مجلد (" + entries.Where(Function(x) VelratoArchiveGroups.Normalize(x.FileGroup) = "").Count().ToString() + ")"
                unfiled.Checked = currentFilter = ""
                chips.Add(unfiled)
                FolderChips.Controls.Add(unfiled)
            End If
            ' The final order is ChipAll first, then the folder chips, then the no-folder chip,
            ' with ToggleView last.
            FolderChips.Controls.SetChildIndex(ChipAll, 0)
            Dim childIndex = 1
            For Each chip In chips
                FolderChips.Controls.SetChildIndex(chip, childIndex)
                childIndex += 1
            Next
            FolderChips.Controls.SetChildIndex(ToggleView, FolderChips.Controls.Count - 1)
        Finally
            updatingChips = False
        End Try
    End Sub
    Private Function ChipCaption(name As String) As String
        Return If(name.Length = 0, "بدون مجلد", name)
    End Function
    ''' <summary>
    ''' Each chip stores its folder name in Tag, which the click and drop handlers read back; the
    ''' empty name means no folder.
    ''' </summary>
    Private Function CreateFolderChip(name As String) As CheckButton
        Dim chip As New CheckButton()
        chip.Tag = name
        chip.AccessibleName = ChipCaption(name)
        chip.ToolTip = If(name.Length = 0, "تصفية الملفات غير المصنفة في مجلدات" + ControlChars.CrLf +
            "أفلت ملفات أو بلاطات هنا لتصبح بلا مجلد",
            "تصفية ملفات هذا المجلد" + ControlChars.CrLf + "أفلت ملفات أو بلاطات هنا لإضافتها/نقلها إليه")
        chip.Size = New Size(96, 30)
        chip.Margin = New Padding(2, 0, 2, 0)
        chip.Appearance.Font = New Font("Segoe UI", 9.0F)
        chip.Appearance.Options.UseFont = True
        chip.AllowDrop = True
        AddHandler chip.Click, AddressOf ChipClicked
        AddHandler chip.DragEnter, AddressOf ChipDragEnter
        ' DragOver reuses the DragEnter handler, so the effect is recomputed while hovering.
        AddHandler chip.DragOver, AddressOf ChipDragEnter
        AddHandler chip.DragDrop, AddressOf ChipDragDrop
        Return chip
    End Function
    Private Sub ChipClicked(sender As Object, e As EventArgs)
        If updatingChips OrElse disposedArchive Then Return
        Dim chip = TryCast(sender, CheckButton)
        If chip Is Nothing Then Return
        ' ChipAll maps to Nothing (no filter); any other chip maps to its Tag.
        currentFilter = If(chip Is ChipAll, Nothing, TryCast(chip.Tag, String))
        ApplyFilter()
        UpdateDescription()
    End Sub
    Private Sub ChipDragEnter(sender As Object, e As DragEventArgs)
        Dim chip = CType(sender, CheckButton)
        Dim target = If(chip Is ChipAll, Nothing, TryCast(chip.Tag, String))
        e.Effect = DragDropEffects.None
        ' Drops onto ChipAll are refused, as is any drop while busy, scanning or without write
        ' access.
        If target Is Nothing OrElse busy OrElse scanning OrElse Not CanWrite() Then Return
        ' An internal move is accepted only when the selection data refers to this same form
        ' instance; outside files or bitmaps are offered as copies.
        If e.Data.GetDataPresent("VelratoArchiveSelection") AndAlso ReferenceEquals(e.Data.GetData("VelratoArchiveSelection"), Me) Then
            e.Effect = DragDropEffects.Move
            Return
        End If
        If e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Bitmap) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub UpdateDescription()
        If DescriptionLabel Is Nothing Then Return
        ' Shows the total entry count whatever the filter, followed by the current folder target.
        DescriptionLabel.Text = entries.Count.ToString() + " ملف • يُحفظ في: " + If(currentFilter Is Nothing, "الكل", If(currentFilter.Length = 0, "بدون مجلد", currentFilter))
    End Sub
    Private Sub ToggleViewClicked(sender As Object, e As EventArgs) Handles ToggleView.Click
        ' Switches the same grid between its tile view and its grid view.
        FilesGrid.MainView = If(FilesGrid.MainView Is Tiles, CType(FileView, BaseView), CType(Tiles, BaseView))
    End Sub
    Private Sub GroupsClicked(sender As Object, e As EventArgs) Handles BtnGroups.Click
        ' The popup opens at the button's bottom-right corner in screen coordinates.
        GroupsMenu.ShowPopup(BtnGroups.PointToScreen(New Point(BtnGroups.Width, BtnGroups.Height)))
    End Sub
    Private Sub GroupsMenuBeforePopup(sender As Object, e As EventArgs) Handles GroupsMenu.BeforePopup
        BuildMoveMenu()
        ' Child, rename and delete need a named folder selected, so an empty or Nothing filter
        ' disables them; move-to needs at least one selected entry.
        Dim enabled = groupsReady AndAlso CanWrite() AndAlso Not busy AndAlso Not scanning
        MenuGroupNew.Enabled = enabled
        MenuGroupChild.Enabled = enabled AndAlso Not String.IsNullOrEmpty(currentFilter)
        MenuGroupRename.Enabled = MenuGroupChild.Enabled
        MenuGroupDelete.Enabled = MenuGroupChild.Enabled
        MenuMoveTo.Enabled = enabled AndAlso SelectedEntries().Count > 0
    End Sub
    Private Sub BuildMoveMenu()
        ' Previous move items are removed from the bar manager and disposed before rebuilding, so
        ' items do not pile up across popups.
        For Each item In moveMenuItems
            ArchiveBarManager.Items.Remove(item)
            item.Dispose()
        Next
        moveMenuItems.Clear()
        MenuMoveTo.ClearLinks()
        For Each groupName In groupNames
            moveMenuItems.Add(CreateMoveItem(groupName))
        Next
        ' An extra empty-named item is always appended as the target for moving files out of any
        ' folder.
        moveMenuItems.Add(CreateMoveItem(""))
        For Each item In moveMenuItems
            MenuMoveTo.AddItem(item)
        Next
    End Sub
    Private Function CreateMoveItem(name As String) As BarButtonItem
        Dim item As New BarButtonItem(ArchiveBarManager, ChipCaption(name)) With {
            .Tag = name,
            .Hint = "نقل الملفات المحددة إلى " + ChipCaption(name)
        }
        ' The SVG icon is read from the form's resources as text and parsed again for each item
        ' created.
        Dim resources As New ComponentModel.ComponentResourceManager(GetType(FrmArchiveRecord))
        item.ImageOptions.SvgImage = SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("GroupsSvg"))))
        item.ImageOptions.SvgImageSize = New Size(16, 16)
        AddHandler item.ItemClick, AddressOf MoveToClicked
        Return item
    End Function
#End Region
End Class
