' Manages the archive entries of a scanner form. Each entry is either a staged local file that has
' not been saved yet (IDNumber 0) or a saved row (IDNumber above 0). Storage goes through a
' document archive store, or through medical-service attachment calls once ConfigureService has
' switched the form into service mode. Drags inside the group tree move the current selection
' between groups, while files or bitmaps dropped anywhere else are copied in. Every change to the
' entry list reruns ApplyAvailability, and EnsureContext guards operations against a changed
' record or read-only mode.
Imports System.ComponentModel
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Drag and archive data "
    ''' <summary>
    ''' DragEnter and DragOver share this handler, so the effect is recomputed as the pointer
    ''' crosses nodes; it starts at None so every early return refuses the drop.
    ''' </summary>
    Private Sub GroupDragEnter(sender As Object, e As DragEventArgs) Handles GroupList.DragEnter, GroupList.DragOver
        Dim target = GroupList.CalcHitInfo(GroupList.PointToClient(New Point(e.X, e.Y))).Node
        e.Effect = DragDropEffects.None
        ' Drops are accepted only on group nodes, which have a String tag. Entry nodes carry
        ' an SilaArchiveEntry.
        If Not CanWrite() OrElse busy OrElse scanning OrElse Not groupsReady OrElse target Is Nothing OrElse Not TypeOf target.Tag Is String Then Return
        ' A move is recognised only when the data object wraps this very form instance, so a
        ' selection dragged from another scanner window is not treated as a move; outside files or
        ' bitmaps become a copy.
        If e.Data.GetDataPresent("VelratoArchiveSelection") AndAlso ReferenceEquals(e.Data.GetData("VelratoArchiveSelection"), Me) Then
            e.Effect = DragDropEffects.Move
        ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Bitmap) Then
            e.Effect = DragDropEffects.Copy
        End If
        ' Expanding and focusing the hovered group shows the user which group will receive the
        ' drop.
        If e.Effect <> DragDropEffects.None Then
            target.Expanded = True
            GroupList.FocusedNode = target
        End If
    End Sub
    Private Sub StartArchiveDrag(sender As Object, e As MouseEventArgs) Handles GroupList.MouseDown
        ' The press position is kept so MoveArchiveDrag can measure the distance moved and
        ' hit-test the node where the button went down.
        dragStart = e.Location
    End Sub
    Private Sub MoveArchiveDrag(sender As Object, e As MouseEventArgs) Handles GroupList.MouseMove
        If e.Button <> MouseButtons.Left OrElse busy OrElse Not CanWrite() Then Return
        ' A drag starts only once the pointer leaves the system drag rectangle; with a 4×4 drag
        ' size, moving 3 pixels in both directions still counts as a click.
        If Math.Abs(e.X - dragStart.X) < SystemInformation.DragSize.Width AndAlso Math.Abs(e.Y - dragStart.Y) < SystemInformation.DragSize.Height Then Return
        ' Hit-testing uses the press point rather than the current point, so the drag belongs to
        ' the entry under the original mouse-down.
        Dim hit = GroupList.CalcHitInfo(dragStart)
        If hit.Node Is Nothing OrElse Not TypeOf hit.Node.Tag Is SilaArchiveEntry Then Return
        ' The selection is held in a field while the modal DoDragDrop runs, and Finally clears it
        ' so a cancelled or failed drag leaves nothing behind.
        dragEntries = SelectedEntries()
        If dragEntries.Count = 0 Then Return
        Try
            ' The payload is the form itself rather than the entries; GroupDragEnter matches it
            ' with ReferenceEquals.
            GroupList.DoDragDrop(New DataObject("VelratoArchiveSelection", Me), DragDropEffects.Move)
        Finally
            dragEntries = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' WithRights copies this value onto every entry returned by ReadEntries.
    ''' </summary>
    Private centerRights As SilaArchiveFolderRights = SilaArchiveFolderRights.All
    Private ReadOnly folderItems As New BindingList(Of SilaArchiveFolderItem)
    Private ReadOnly folderBack As New Stack(Of String), folderForward As New Stack(Of String)
    Private ReadOnly loadingThumbnails As New HashSet(Of SilaArchiveFolderItem)
    Private ReadOnly folderTypeImages As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly thumbnailCache As New Queue(Of SilaArchiveFolderItem)
    ''' <summary>
    ''' A count of one lets only one holder through at a time.
    ''' </summary>
    Private ReadOnly thumbnailGate As New Threading.SemaphoreSlim(1, 1)
    ''' <summary>
    ''' The interval equals the system double-click time.
    ''' </summary>
    Private ReadOnly workspaceClickTimer As New Timer With {.Interval = SystemInformation.DoubleClickTime}
    Private ReadOnly folderPositions As New Dictionary(Of String, Tuple(Of Integer, Integer, Integer))
#Region " Revisions and scanner properties "
    ''' <summary>
    ''' A concurrent dictionary so it can be updated from more than one thread.
    ''' </summary>
    Private ReadOnly selectedRevisions As New Concurrent.ConcurrentDictionary(Of Long, Guid)
    Private ReadOnly revisionPaths As New Dictionary(Of Guid, String)

    Private noteRequest As Guid = Guid.NewGuid(), noteIdentity As Guid = Guid.NewGuid(), noteOperation As String = "Add"
    Private ReadOnly noteDrafts As New Dictionary(Of Long, ArchiveNoteDraft)
    Private ReadOnly pendingRevisions As New Dictionary(Of Long, PendingArchiveRevision)
    Private groupNames As New List(Of String)
    ''' <summary>
    ''' Ordinal comparison keeps group names that differ only in case as separate keys.
    ''' </summary>
    Private groupParents As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Private groupNodes As New Dictionary(Of String, TreeListNode)(StringComparer.Ordinal)
    ''' <summary>
    ''' SelectedEntries reads the Checked state of these nodes to find the checked entries.
    ''' </summary>
    Private fileNodes As New Dictionary(Of SilaArchiveEntry, TreeListNode)
    Private fileIconIndexes As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

    Public Property TempDocumentID As Long
    Public Property TempDocumentType As Long
    Public Property ArchiveSourceKey As String = ""
    Public Property TempLblTitel As String = ""
    Public Property TempSickNo As Boolean = False
    ''' <summary>
    ''' The table starts with no columns; ConfigureService adds the schema once, and
    ''' RememberServiceFile appends one row per saved service attachment.
    ''' </summary>
    ReadOnly _SavedServiceFiles As New DataTable("SavedServiceFiles")
    Public ReadOnly Property SavedServiceFiles As DataTable
        Get
            Return _SavedServiceFiles
        End Get
    End Property
    Private staging As New SilaArchiveStaging
    ''' <summary>
    ''' IDNumber 0 marks an entry staged but not saved; the Save button and the status text count
    ''' entries on that basis.
    ''' </summary>
    Private entries As New BindingList(Of SilaArchiveEntry)
    Private previewGate As New Threading.SemaphoreSlim(1, 1)
    Public Property IsDocumentDon As Boolean
    Public Property CheckQRCode As Boolean
#End Region

    Sub New()
        InitializeComponent()
        ' The form subscribes to a shared runtime event and closes itself when classification
        ' access is invalidated.
        AddHandler VelratoDocumentClassificationRuntime.AccessInvalidated, AddressOf ClassificationAccessInvalidated
        WireWorkspace()
        ' Any add, remove or item change in the list refreshes button states and the status
        ' counts.
        AddHandler entries.ListChanged, Sub() ApplyAvailability()
        ' Drop handlers are attached recursively to every control that exists after
        ' InitializeComponent; controls added later do not receive them.
        RegisterDropSurface(Me)
        ApplyAvailability()
    End Sub

    Private Sub ClassificationAccessInvalidated(sender As Object, e As EventArgs)
        ' The guard stops a repeated invalidation from disposing the form a second time.
        If Not disposedArchive AndAlso Not IsDisposed Then
            Hide()
            Dispose()
        End If
    End Sub

    Public Sub ConfigureService(context As MedicalServiceContext, Optional readOnlyMode As Boolean = False)
        If context Is Nothing OrElse context.MedicalServiceID = Guid.Empty Then Throw New ArgumentException("A saved service context is required.")
        ' A second call is allowed only for the same service ID.
        If serviceArchiveEnabled AndAlso scopedService.MedicalServiceID <> context.MedicalServiceID Then Throw New InvalidOperationException("An archive window cannot switch service identity.")
        ' Configuration must come before the store is opened or any entries are loaded.
        If archiveStore IsNot Nothing OrElse entries.Count > 0 Then Throw New InvalidOperationException("Configure the archive before opening it.")
        scopedService = context
        ' The flag is ORed, so a later call with readOnlyMode False cannot make a read-only
        ' archive writable again.
        serviceReadOnly = serviceReadOnly OrElse readOnlyMode
        serviceArchiveEnabled = True
        TempDocumentID = context.FatoraID
        TempDocumentType = context.DocumentType
        TempLblTitel = context.ItemName
        CheckQRCode = False
        ' Columns are added only the first time, so repeated configuration keeps the schema and
        ' existing rows.
        If SavedServiceFiles.Columns.Count = 0 Then
            SavedServiceFiles.Columns.Add("IDNumber", GetType(Long))
            SavedServiceFiles.Columns.Add("MedicalServiceID", GetType(Guid))
            SavedServiceFiles.Columns.Add("FileName", GetType(String))
        End If
    End Sub

    ''' <summary>
    ''' Throws instead of returning a result; writable=True adds the read-only and saved-record
    ''' checks on top of the store checks.
    ''' </summary>
    Private Sub EnsureContext(Optional writable As Boolean = False)
        If archiveStore Is Nothing Then Throw New InvalidOperationException("الأرشيف غير جاهز.")
        ' Catches TempDocumentID or TempDocumentType changing after the store was opened for
        ' another record.
        If archiveStore.DocumentID <> TempDocumentID OrElse archiveStore.DocumentType <> TempDocumentType Then Throw New InvalidOperationException("تغيّر السجل المرتبط؛ أغلق الأرشيف وافتحه من السجل الصحيح.")
        If writable AndAlso (IsDocumentDon OrElse (serviceArchiveEnabled AndAlso (serviceReadOnly OrElse scopedService.IsArchiveReadOnly))) Then Throw New UnauthorizedAccessException("هذا الأرشيف للقراءة فقط.")
        If writable AndAlso Not HasSavedRecordContext() Then Throw New InvalidOperationException("حدد سجلًا محفوظًا ونوع المستند أولًا.")
    End Sub
    Private Function CanWrite() As Boolean
        ' Outside service mode only IsDocumentDon blocks writing; in service mode both the form
        ' flag and the context flag must be off. For example, serviceReadOnly False with
        ' IsArchiveReadOnly True gives False.
        Return Not IsDocumentDon AndAlso (Not serviceArchiveEnabled OrElse (Not serviceReadOnly AndAlso Not scopedService.IsArchiveReadOnly))
    End Function
    Private Sub ApplyAvailability()
        Dim writable As Boolean = CanWrite() AndAlso Not busy AndAlso Not scanning
        For Each item In {BtnRecordAudio, BtnAttachment, BtnPaste, BtnScanMulti, BtnVelratoScanner, BtnApplyGroup}
            item.Enabled = writable
        Next
        ' Save is enabled only while at least one staged entry exists.
        BtnSave.Enabled = writable AndAlso entries.Any(Function(x) x.IDNumber = 0)
        selectSource.Enabled = Not busy AndAlso Not scanning
        BtnNew.Enabled = Not busy AndAlso Not scanning
        MenuDelete.Enabled = writable
        ' Delete-all stays disabled in service mode even when the archive is writable.
        MenuDeleteAll.Enabled = writable AndAlso Not serviceArchiveEnabled
        BtnWhatsApp.Enabled = Not busy AndAlso Not scanning AndAlso entries.Count > 0
        ' With 3 saved and 2 staged entries, the status shows those counts, plus a working marker
        ' while busy.
        ArchiveStatus.Text = $"{entries.Where(Function(x) x.IDNumber > 0).Count()} محفوظ  •  {entries.Where(Function(x) x.IDNumber = 0).Count()} بانتظار الحفظ{If(busy, "  •  جارٍ العمل…", "")}"
        UpdateGroupCounts()
        ApplyCenterAvailability()
        BtnRecordAudio.Visible = audioAllowed AndAlso Not centerPreviewOnly
        ApplyPhoneUploadAvailability(writable)
    End Sub

    Private Function ReadEntries() As List(Of SilaArchiveEntry)
        ' Each entry carries the folder rights this form holds, so its note rights follow them.
        If Not serviceArchiveEnabled Then Return WithRights(FilterCenterFiles(archiveStore.List()))
        Dim rows = MedicalServiceExecutionService.ReadAttachments(scopedService, MedicalClinicalSql.UserNo())
        Dim values As New List(Of SilaArchiveEntry)
        For Each row As DataRow In rows.Rows
            ' A null SaveDate becomes Date.MinValue, and each row is stamped with the current
            ' service ID.
            values.Add(New SilaArchiveEntry With {.IDNumber = CLng(row("IDNumber")), .FileName = Convert.ToString(row("FileName")), .FileType = Convert.ToString(row("FileType")), .FileGroup = Convert.ToString(row("FileGroup")), .SavedAt = If(IsDBNull(row("SaveDate")), Date.MinValue, CDate(row("SaveDate"))), .MedicalServiceID = scopedService.MedicalServiceID})
        Next
        Return WithRights(FilterCenterFiles(values))
    End Function
    ''' <summary>
    ''' Modifies the given list in place and returns the same instance.
    ''' </summary>
    Private Function WithRights(entries As List(Of SilaArchiveEntry)) As List(Of SilaArchiveEntry)
        For Each entry In entries : entry.Rights = centerRights : Next
        Return entries
    End Function
    Private ReadOnly typeIcons As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)
    Private Function TypeIcon(extension As String) As Image
        ' A null extension becomes "", and keys are lower-cased, so ".PDF" and ".pdf" share one
        ' generated bitmap.
        Dim key As String = If(extension, "").ToLowerInvariant()
        If typeIcons.ContainsKey(key) Then Return typeIcons(key)
        Dim glyph As New Bitmap(40, 44)
        ' PDFs are drawn red, spreadsheet types green, and everything else blue.
        Dim fillColor As Color = If(key = ".pdf", Color.Firebrick, If({".xls", ".xlsx", ".csv"}.Contains(key), Color.SeaGreen, Color.SteelBlue))
        Using g = Graphics.FromImage(glyph), brush As New SolidBrush(fillColor), f As New Font("Tahoma", 8, FontStyle.Bold)
            g.Clear(Color.Transparent) : g.FillRectangle(brush, 3, 2, 34, 40)
            ' The leading dot is dropped and the text is cut to four characters: ".xlsx" gives
            ' "XLSX", ".markdown" gives "MARK", and "" or "." gives "FILE".
            Dim caption As String = If(key.Length > 1, key.Substring(1).ToUpperInvariant(), "FILE")
            If caption.Length > 4 Then caption = caption.Substring(0, 4)
            Using sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(caption, f, Brushes.White, New RectangleF(0, 0, 40, 44), sf)
            End Using
        End Using
        ' The cached bitmap is shared by every caller, so callers must not dispose it.
        typeIcons.Add(key, glyph) : Return glyph
    End Function
    Private Sub RegisterDropSurface(surface As Control)
        surface.AllowDrop = True
        AddHandler surface.DragEnter, AddressOf ArchiveDragEnter
        AddHandler surface.DragDrop, AddressOf ArchiveDragDrop
        For Each child As Control In surface.Controls : RegisterDropSurface(child) : Next
    End Sub
    Private Sub ArchiveDragEnter(sender As Object, e As DragEventArgs)
        ' GroupList has its own drag handler, and internal selections are skipped here so they are
        ' never turned into copies.
        If ReferenceEquals(sender, GroupList) OrElse e.Data.GetDataPresent("VelratoArchiveSelection") Then Return
        e.Effect = If(CanWrite() AndAlso Not busy AndAlso Not scanning AndAlso (e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Bitmap)), DragDropEffects.Copy, DragDropEffects.None)
    End Sub
    Private Sub StageImage(source As Image)
        EnsureContext(True)
        Dim path As String = staging.NewPath("صورة-" & Date.Now.ToString("yyyyMMdd-HHmmss") & ".png")
        source.Save(path, Drawing.Imaging.ImageFormat.Png)
        ' LegacyImage is set only in document mode, which makes MaterializeOriginal later detect
        ' the real image format of such entries.
        Dim entry As New SilaArchiveEntry With {.FileName = IO.Path.GetFileName(path), .FileType = ".png", .FileGroup = VelratoArchiveGroups.Normalize(selectedGroup), .LocalPath = path, .LegacyImage = Not serviceArchiveEnabled, .SavedAt = Date.Now, .TypeIcon = TypeIcon(".png")}
        entries.Add(entry)
        ApplyAvailability()
        FocusArchiveEntry(entry)
        If Not scanning Then ChooseBatchPreparation()
    End Sub

    ''' <summary>
    ''' With no path this opens the file chooser. With a path, the file goes straight to the given
    ''' record, which may differ from the form's own record.
    ''' </summary>
    Public Sub BtnAttachment_Click(sender As Object, e As EventArgs, Optional SelectedFilePath As String = "", Optional SelectedDocumentID As String = "", Optional SelectedDocumentType As Long = 0, Optional SelectedLblTitel As String = "") Handles BtnAttachment.Click
        If IsDocumentDon Then Return
        If String.IsNullOrWhiteSpace(SelectedFilePath) Then
            ChooseFiles()
            Return
        End If
        Try
            ' The temporary staging area is disposed when the Using block ends.
            Using stagingArea As New SilaArchiveStaging
                Dim entry = stagingArea.Capture(SelectedFilePath, VelratoArchiveGroups.Normalize(selectedGroup))
                If serviceArchiveEnabled Then
                    If serviceReadOnly OrElse scopedService.IsArchiveReadOnly Then Throw New UnauthorizedAccessException("This service archive is read-only.")
                    ' This direct path caps files at 20 MB (20971520 bytes), while SaveEntry
                    ' allows up to 50 MB (52428800 bytes).
                    If New IO.FileInfo(entry.LocalPath).Length > 20971520 Then Throw New IO.IOException("Attachment exceeds 20 MB.")
                    entry.IDNumber = MedicalServiceExecutionService.AddAttachment(scopedService, entry.FileName, entry.FileType, entry.FileGroup, IO.File.ReadAllBytes(entry.LocalPath), MedicalClinicalSql.UserNo())
                    RememberServiceFile(entry)
                Else
                    ' A separate store is built for the passed document ID and type rather than
                    ' using archiveStore.
                    Dim store As New SilaArchiveStore(MedicalClinicalSql.ConnectionString(), CLng(OBJ.ToDec(SelectedDocumentID, Nothing)), SelectedDocumentType, MedicalClinicalSql.UserNo()) With {.SourceKey = ArchiveSourceKey}
                    entry.IDNumber = store.Insert(entry)
                    SetUserHistory(SelectedDocumentType, CLng(OBJ.ToDec(SelectedDocumentID, Nothing)), "إضافة مرفق للأرشيف", entry.FileName & " — " & SelectedLblTitel)
                End If
            End Using
            ' The view is refreshed only when the form has a handle and its own store is open.
            If IsHandleCreated AndAlso archiveStore IsNot Nothing Then RefreshClicked(Nothing, EventArgs.Empty)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Public Sub Save()
        BtnSave.PerformClick()
    End Sub

    Private Sub SaveEntry(entry As SilaArchiveEntry)
        If serviceReadOnly Then Throw New UnauthorizedAccessException("This service archive is read-only.")
        If IsDocumentDon Then Throw New UnauthorizedAccessException("This archive is read-only.")
        If Not serviceArchiveEnabled Then
            ' In document mode, Recover is tried first, and Insert runs only when Recover returns
            ' False.
            If Not archiveStore.Recover(entry, staging) Then entry.IDNumber = archiveStore.Insert(entry)
        Else
            ' AttemptedID comes from the receipt callback of an earlier upload. If that ID now
            ' exists on the server, its bytes are downloaded and compared with the local file, and
            ' a match is adopted without uploading again. If the ID is absent, it is cleared and
            ' the file is uploaded afresh.
            If entry.AttemptedID > 0 Then
                If MedicalServiceExecutionService.ReadAttachments(scopedService, MedicalClinicalSql.UserNo()).AsEnumerable().Any(Function(x) CLng(x("IDNumber")) = entry.AttemptedID) Then
                    Dim payload = MedicalServiceExecutionService.ReadAttachment(scopedService, entry.AttemptedID, MedicalClinicalSql.UserNo())
                    Dim check As String = staging.NewPath(entry.FileName)
                    IO.File.WriteAllBytes(check, payload)
                    ' A server copy that does not match the local file stops the save instead of
                    ' attaching a duplicate.
                    If Not SilaArchiveStore.SameContent(check, entry.LocalPath) Then Throw New IO.IOException("تعذر مطابقة نتيجة الحفظ السابقة.")
                    entry.IDNumber = entry.AttemptedID
                    ' The context is reloaded after adopting the earlier result.
                    scopedService = MedicalServiceExecutionService.LoadContext(scopedService.ConnectionString, scopedService.MedicalServiceID, MedicalClinicalSql.UserNo())
                    Return
                End If
                entry.AttemptedID = 0
            End If
            If New IO.FileInfo(entry.LocalPath).Length > 52428800 Then Throw New IO.IOException("حد مستندات الخدمة 50 ميجابايت.")
            ' The callback records the ID as soon as the receipt arrives, so a failure after the
            ' server insert leaves AttemptedID for the retry check above.
            entry.IDNumber = MedicalServiceExecutionService.AddAttachmentWithReceipt(scopedService, entry.FileName, entry.FileType, entry.FileGroup, IO.File.ReadAllBytes(entry.LocalPath), MedicalClinicalSql.UserNo(), Sub(result) entry.AttemptedID = result)
        End If
    End Sub
    Private Sub RememberServiceFile(entry As SilaArchiveEntry)
        ' An ID that is already listed is not added again.
        If Not SavedServiceFiles.AsEnumerable().Any(Function(x) CLng(x("IDNumber")) = entry.IDNumber) Then SavedServiceFiles.Rows.Add(entry.IDNumber, scopedService.MedicalServiceID, entry.FileName)
    End Sub
    Private Function SelectedEntries() As List(Of SilaArchiveEntry)
        ' Priority runs from checked nodes, to tree selection, to currentEntry, to the focused
        ' node; for example, with none checked and two nodes selected, those two entries are
        ' returned.
        Dim checked = fileNodes.Where(Function(x) x.Value.Checked).Select(Function(x) x.Key).ToList()
        If checked.Count = 0 Then checked = GroupList.Selection.Cast(Of TreeListNode).Select(Function(x) TryCast(x.Tag, SilaArchiveEntry)).Where(Function(x) x IsNot Nothing).Distinct().ToList()
        Dim focusedEntry As SilaArchiveEntry = If(GroupList.FocusedNode Is Nothing, Nothing, TryCast(GroupList.FocusedNode.Tag, SilaArchiveEntry))
        If checked.Count = 0 AndAlso currentEntry IsNot Nothing Then checked.Add(currentEntry)
        If checked.Count = 0 AndAlso focusedEntry IsNot Nothing Then checked.Add(focusedEntry)
        Return checked
    End Function
    Private Function MaterializeOriginal(entry As SilaArchiveEntry) As String
        ' A saved entry is checked against a fresh listing on every call before its content is
        ' used.
        If entry.IDNumber > 0 AndAlso Not ReadEntries().Any(Function(x) x.IDNumber = entry.IDNumber) Then Throw New IO.IOException("الملف لم يعد متاحًا في هذا الأرشيف.")
        ' An existing local copy is reused without downloading.
        If Not String.IsNullOrEmpty(entry.LocalPath) AndAlso IO.File.Exists(entry.LocalPath) Then Return entry.LocalPath
        Dim path As String = staging.NewPath(entry.FileName)
        If serviceArchiveEnabled Then
            IO.File.WriteAllBytes(path, MedicalServiceExecutionService.ReadAttachment(scopedService, entry.IDNumber, MedicalClinicalSql.UserNo()))
        Else
            archiveStore.ReadToFile(entry, path)
        End If
        If entry.LegacyImage Then
            Dim extension As String
            ' The image is read from the file contents; for example, a ".png"-named file holding
            ' JPEG data gets ".jpg". Using releases the file lock that Image.FromFile holds before
            ' File.Move runs.
            Using picture = Drawing.Image.FromFile(path)
                extension = If(picture.RawFormat.Guid = Drawing.Imaging.ImageFormat.Jpeg.Guid, ".jpg", If(picture.RawFormat.Guid = Drawing.Imaging.ImageFormat.Bmp.Guid, ".bmp", If(picture.RawFormat.Guid = Drawing.Imaging.ImageFormat.Tiff.Guid, ".tif", If(picture.RawFormat.Guid = Drawing.Imaging.ImageFormat.Gif.Guid, ".gif", ".png"))))
                entry.FileType = extension : entry.FileName = IO.Path.ChangeExtension(entry.FileName, extension)
            End Using
            ' The staged file is renamed so its extension matches the detected format.
            If Not String.Equals(IO.Path.GetExtension(path), extension, StringComparison.OrdinalIgnoreCase) Then
                Dim renamed As String = staging.NewPath(entry.FileName)
                IO.File.Move(path, renamed)
                path = renamed
            End If
        End If
        ' The path is stored on the entry so later calls take the local-copy branch.
        entry.LocalPath = path : Return path
    End Function
End Class
