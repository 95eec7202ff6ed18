' A WinForms control that shows a saved record's archive attachments as tiles and lets the user
' add files by dialog, clipboard paste or drag and drop, writing each one straight to the archive
' store. Bind stores the record key and starts ReloadAsync, which lists entries on a worker thread
' and hands them to Publish through OnUi. A shared loadVersion counter lets late list and
' thumbnail results for an older list be dropped. The busy flag keeps save, open, save-as and
' delete from overlapping, and ApplyAvailability recomputes button states after each change.
' Thumbnails load lazily as tiles are drawn, one at a time, while per-extension icons are shared,
' so they must never be disposed per item.
Imports System.ComponentModel
Imports System.Threading
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.WinExplorer

''' <summary>
''' عرض مصغّر واضح للمرفقات المحفوظة في أرشيف السجل، مع إضافة فورية بالزر واللصق والسحب.
''' يكتب الملفات مباشرةً إلى جداول الأرشيف ـ لا يوجد سياق غير محفوظ بزر «إضافة»، فالمرفق يصبح
''' جزءًا حيًّا من السجل فور حفظه في الأرشيف، وبمعزل عن أي استمارات أو تخطيطات.
''' </summary>
Public Class UcVelratoAttachments
    ''' <summary>يُطلَق بعدد المرفقات بعد كل تحميل.</summary>
    Public Event CountChanged(ByVal count As Integer)

    ''' <summary>
    ''' Wraps one archive entry for the grid; Thumbnail is writable so a tile can start with a
    ''' shared type icon and later swap in its own image.
    ''' </summary>
    Public NotInheritable Class VelratoAttachmentTileItem
        Public ReadOnly Property Entry As SilaArchiveEntry
        Public ReadOnly Property FileName As String
        Public ReadOnly Property TileDescription As String
        Public Property Thumbnail As Image

        Public Sub New(ByVal entry As SilaArchiveEntry, ByVal thumbnail As Image)
            _Entry = entry
            FileName = entry.FileName
            Me.Thumbnail = thumbnail
            ' For FileType ".pdf" the description is "PDF • " followed by SavedAt as yyyy/MM/dd;
            ' when SavedAt equals its default value, the date-not-recorded text is shown instead.
            TileDescription = entry.FileType.TrimStart("."c).ToUpperInvariant() & " • " & If(entry.SavedAt = Nothing, "تاريخ غير مسجل", entry.SavedAt.ToString("yyyy/MM/dd"))
        End Sub
    End Class

    ''' <summary>
    ''' Temporary area that receives pasted images, captured files and materialized copies; it is
    ''' disposed in ReleaseDrawer.
    ''' </summary>
    Private ReadOnly staging As New SilaArchiveStaging()
    Private ReadOnly items As New BindingList(Of VelratoAttachmentTileItem)()
    ''' <summary>
    ''' Per-extension icons shared by many tiles; any image found among its values is shared and is
    ''' skipped whenever per-item thumbnails are disposed.
    ''' </summary>
    Private ReadOnly typeIcons As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Items whose thumbnail load has started, so repeated draw events for the same tile don't
    ''' start another; entries stay until the next Publish, so each item is tried at most once per
    ''' list.
    ''' </summary>
    Private ReadOnly loadingThumbnails As New HashSet(Of VelratoAttachmentTileItem)()
    ''' <summary>
    ''' Items currently holding a real thumbnail, in load order; LoadThumbnail caps it at 160 and
    ''' evicts from the front.
    ''' </summary>
    Private ReadOnly thumbnailCache As New Queue(Of VelratoAttachmentTileItem)()
    ''' <summary>
    ''' Lets only one thumbnail load run at a time.
    ''' </summary>
    Private ReadOnly thumbnailGate As New SemaphoreSlim(1, 1)
    Private boundType As Long
    Private boundId As Long
    Private boundTitle As String = ""
    Private boundSource As String = ""

    ' رقم الجلسة يمنع وصول جلب قديم ـ تأخر قرص أو استلام فارغ ـ فيما بعد تغيير السجل.
    Private loadVersion As Integer
    ''' <summary>
    ''' True while a save, open, save-as or delete runs; handlers check it before starting, and
    ''' CanWrite uses it to disable the add buttons.
    ''' </summary>
    Private busy As Boolean
    Private disposedDrawer As Boolean
    Private phoneUploadAvailable As Boolean
    ''' <summary>
    ''' Set on the first check, so phone-upload availability is checked once per control instance,
    ''' even across later Bind calls.
    ''' </summary>
    Private phoneUploadChecked As Boolean

    Public Sub New()
        InitializeComponent()
        FilesGrid.DataSource = items
        ' Thumbnails are requested from the draw event, so only tiles that are actually drawn load
        ' one; non-item rows arrive as Nothing and are ignored.
        AddHandler Tiles.CustomDrawItem, Sub(sender, e) LoadThumbnail(TryCast(Tiles.GetRow(e.RowHandle), VelratoAttachmentTileItem))
        ' ReloadAsync returns early while there is no window handle, so a Bind made before the
        ' handle exists is completed here.
        AddHandler Me.HandleCreated, Sub()
                                         If boundId > 0 Then ReloadAsync()
                                     End Sub
        ' Runs after InitializeComponent so every child that exists by then also accepts drops.
        RegisterDropSurface(Me)
        DropHint.Text = "احفظ السجل أولًا لإضافة المرفقات."
        ApplyAvailability("اختر سجلًا محفوظًا لعرض مرفقاته.")
    End Sub

    ''' <summary>تهيئة المكوّن لسجلٍ محفوظ وتحميل مرفقاته غير المتزامن.</summary>
    Public Sub Bind(ByVal documentType As Long, ByVal documentId As Long, ByVal title As String, Optional ByVal sourceKey As String = "")
        boundType = documentType
        boundId = documentId
        boundTitle = If(title, "")
        boundSource = sourceKey
        ' Called even for documentId <= 0, in which case ReloadAsync empties the list and shows
        ' the save-first hint.
        ReloadAsync()
        If documentId > 0 Then CheckPhoneUploadAvailabilityAsync()
    End Sub

    ''' <summary>إلغاء الجلسة عند فتح سجل جديد، فتُتجاهَل أي نتيجة قديمة تصل بعد ذلك.</summary>
    Public Sub Clear()
        boundType = 0
        boundId = 0
        boundTitle = ""
        boundSource = ""
        ' Makes any in-flight load for the old record stale; Publish then bumps the counter again
        ' while it empties the list.
        loadVersion += 1
        Publish(Nothing)
        DropHint.Text = "احفظ السجل أولًا لإضافة المرفقات."
        ApplyAvailability("")
    End Sub

    Private Function CreateStore(ByVal docId As Long, ByVal docType As Long, ByVal source As String) As SilaArchiveStore
        ' A fresh store is built per call, bound to the given record and the current user number.
        Return New SilaArchiveStore(MedicalClinicalSql.ConnectionString(), docId, docType, MedicalClinicalSql.UserNo()) With {.SourceKey = source}
    End Function

    Private Async Sub ReloadAsync()
        loadVersion += 1
        ' Example: Bind for record A captures version 5; if Bind for B runs before A's list
        ' returns, the counter is 6, so A's result fails the check and is discarded.
        Dim version = loadVersion
        If boundId <= 0 Then
            Publish(Nothing)
            DropHint.Text = "احفظ السجل أولًا لإضافة المرفقات."
            ApplyAvailability("")
            RaiseEvent CountChanged(0)
            Return
        End If
        DropHint.Text = "اسحب الملف هنا أو الصقه (Ctrl+V)"
        ' Without a handle OnUi could not post results; the HandleCreated handler repeats the
        ' reload later.
        If Not IsHandleCreated Then Return
        ApplyAvailability("جارٍ تحميل المرفقات…")
        ' Copies the key into locals so the worker thread uses the record as it was when the load
        ' started, even if Bind changes the fields meanwhile.
        Dim docId = boundId
        Dim docType = boundType
        Dim source = boundSource
        Dim rows As List(Of SilaArchiveEntry) = Nothing
        Try
            rows = Await Task.Run(Function() CreateStore(docId, docType, source).List())
        Catch ex As Exception
            OnUi(Sub()
                     ' The version check keeps an old load's failure from overwriting the status
                     ' of the current record.
                     If version = loadVersion Then StatusLabel.Text = "تعذر تحميل المرفقات: " & ex.Message
                 End Sub)
            Return
        End Try
        OnUi(Sub()
                 If Not disposedDrawer AndAlso version = loadVersion Then Publish(rows)
             End Sub)
    End Sub

    Private Async Sub CheckPhoneUploadAvailabilityAsync()
        ' The flag is set before the await, so a second Bind during the check doesn't start
        ' another; any failure counts as unavailable.
        If phoneUploadChecked OrElse disposedDrawer Then Return
        phoneUploadChecked = True
        Try
            Dim connectionString = MedicalClinicalSql.ConnectionString()
            phoneUploadAvailable = Await Task.Run(Function() SilaArchivePhoneUpload.Available(connectionString))
        Catch ex As Exception
            phoneUploadAvailable = False
        End Try
        OnUi(Sub()
                 ' Passing Nothing refreshes the buttons, including the phone button, without
                 ' touching the status text.
                 If Not disposedDrawer Then ApplyAvailability(Nothing)
             End Sub)
    End Sub

    Private Sub Publish(ByVal rows As List(Of SilaArchiveEntry))
        ' Old per-item thumbnails are disposed before the items are cleared; shared type icons are
        ' skipped.
        DisposeItemThumbnails()
        loadingThumbnails.Clear()
        ' Invalidates thumbnail loads started for the previous list, including ones still waiting
        ' on thumbnailGate.
        loadVersion += 1
        thumbnailCache.Clear()
        ' Suppresses one notification per Add; ResetBindings then refreshes the grid once.
        items.RaiseListChangedEvents = False
        items.Clear()
        If rows IsNot Nothing Then
            For Each entry In rows
                items.Add(New VelratoAttachmentTileItem(entry, TypeIcon(entry.FileType)))
            Next
        End If
        items.RaiseListChangedEvents = True
        items.ResetBindings()
        TitleLabel.Text = "المرفقات (" & items.Count.ToString() & ")"
        ' نميز ثلاث حالات مختلفة: لم يُحمَّل سجل (فارغ)، حُمِّلت مرفقات، حُمِّلت ولا شيء.
        Dim status = If(rows IsNot Nothing, If(items.Count <> 0, items.Count.ToString() & " مرفق في أرشيف هذا السجل.", "لا مرفقات بعد."), "")
        ApplyAvailability(status)
        RaiseEvent CountChanged(items.Count)
    End Sub

    Private Function ArchiveAllowed() As Boolean
        Return GlobalVariables.FormAccess("الأرشيف الالكتروني", False)
    End Function

    Private Function CanWrite() As Boolean
        ' Writing needs a live control, a saved record, archive access and no operation in
        ' progress.
        Return Not disposedDrawer AndAlso boundId > 0 AndAlso ArchiveAllowed() AndAlso Not busy
    End Function

    Private Function CanDelete() As Boolean
        ' When the current user row carries a ChDeleteHaraka column, a nonzero value permits
        ' deleting; otherwise only user number 0 may delete.
        Return If(UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("ChDeleteHaraka"), CDec(OBJ.ToDec(UserDr("ChDeleteHaraka"), Nothing)) <> 0, MedicalClinicalSql.UserNo() = 0)
    End Function

    ''' <summary>
    ''' Like CanWrite but explains the refusal in the status label; it ignores busy, which each
    ''' caller checks itself.
    ''' </summary>
    Private Function EnsureWritableContext() As Boolean
        If disposedDrawer Then Return False
        If boundId <= 0 Then
            StatusLabel.Text = "احفظ السجل أولًا لإضافة المرفقات."
            Return False
        End If
        If Not ArchiveAllowed() Then
            StatusLabel.Text = "ترخيصك لا يدعم الأرشيف الإلكتروني."
            Return False
        End If
        Return True
    End Function

    Private Sub ApplyAvailability(ByVal status As String)
        Dim writable = CanWrite()
        BtnAddFile.Enabled = writable
        BtnPaste.Enabled = writable
        ' The phone button shows only after a successful availability check and with a saved
        ' record bound.
        BtnPhone.Visible = phoneUploadAvailable AndAlso boundId > 0
        BtnPhone.Enabled = BtnPhone.Visible AndAlso writable
        BtnScan.Enabled = writable
        ' Opening the full archive needs no archive-access check here, only a saved record and no
        ' running operation.
        BtnOpenArchive.Enabled = boundId > 0 AndAlso Not busy
        If status IsNot Nothing AndAlso status.Length > 0 Then StatusLabel.Text = status
    End Sub

    Private Async Sub BtnAddFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddFile.Click
        ' Busy and context are checked before the dialog, so no file picker opens when saving is
        ' impossible.
        If busy OrElse Not EnsureWritableContext() Then Return
        Using dialog As New XtraOpenFileDialog() With {.Multiselect = True, .Title = "إضافة ملفات إلى الأرشيف"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Await SaveFilesAsync(dialog.FileNames)
            End If
        End Using
    End Sub

    Private Sub BtnPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPaste.Click
        Try
            ' ImportDataAsync is an Async Sub, so this Try catches only synchronous failures such
            ' as clipboard access; later failures are handled inside ImportDataAsync.
            ImportDataAsync(Clipboard.GetDataObject())
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub BtnPhone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPhone.Click
        If busy OrElse Not EnsureWritableContext() Then Return
        Try
            Using dialog As New FrmArchivePhoneUpload(boundType, boundId, boundSource, boundTitle)
                dialog.ShowDialog(FindForm())
                ' The list is reloaded only when the phone dialog reports received files.
                If dialog.ReceivedCount > 0 Then ReloadAsync()
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ' التقاط اللصق من أي مكان داخل المكوّن، بشرط عدم وجود حقل إدخال يملك التركيز.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Ctrl+V is taken over only when focus is inside this control and not in a text editor, so
        ' text fields keep their normal paste.
        If keyData = (Keys.V Or Keys.Control) AndAlso ContainsFocus AndAlso Not TextInputFocused() Then
            BtnPaste.PerformClick()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Walks down the chain of focused children to the deepest one; for example, control, then
    ''' panel, then a TextEdit returns True.
    ''' </summary>
    Private Function TextInputFocused() As Boolean
        Dim current As Control = Me
        Do
            Dim active = current.Controls.Cast(Of Control).FirstOrDefault(Function(c) c.ContainsFocus)
            If active Is Nothing Then Exit Do
            current = active
        Loop
        Return TypeOf current Is TextBoxBase OrElse TypeOf current Is TextEdit
    End Function

    ''' <summary>
    ''' Recurses through the children present at call time; controls added later are not registered.
    ''' </summary>
    Private Sub RegisterDropSurface(ByVal control As Control)
        control.AllowDrop = True
        AddHandler control.DragEnter, AddressOf ArchiveDragEnter
        AddHandler control.DragDrop, AddressOf ArchiveDragDrop
        For Each child As Control In control.Controls
            RegisterDropSurface(child)
        Next
    End Sub

    ' منطقة الإفلات تُعلِن عن قبول الاستقبال.
    Private Sub ArchiveDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        ' Offers Copy only when writing is allowed and the data carries files or a bitmap;
        ' anything else shows the no-drop cursor.
        e.Effect = If(CanWrite() AndAlso (e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Bitmap)), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    Private Sub ArchiveDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        ImportDataAsync(e.Data)
    End Sub

    Private Async Sub ImportDataAsync(ByVal data As IDataObject)
        If busy OrElse data Is Nothing Then Return
        Try
            If Not EnsureWritableContext() Then Return
            If data.GetDataPresent(DataFormats.FileDrop) Then
                ' Files take precedence when the data carries both files and a bitmap.
                Await SaveFilesAsync(CType(data.GetData(DataFormats.FileDrop), String()))
            ElseIf data.GetDataPresent(DataFormats.Bitmap) Then
                ' The pasted image is disposed once it has been saved to disk.
                Using pasted = CType(data.GetData(DataFormats.Bitmap), Image)
                    Await SaveImageAsync(pasted)
                End Using
            Else
                StatusLabel.Text = "انسخ صورة أو ملفات من ويندوز؛ النصوص والروابط ليست مرفقات."
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Async Function SaveImageAsync(ByVal source As Image) As Task
        If Not EnsureWritableContext() Then Return
        ' The name includes the time down to the second; the image is written as PNG into the
        ' staging area before the archive entry is built.
        Dim path = staging.NewPath("صورة-" & DateTime.Now.ToString("yyyyMMdd-HHmmss") & ".png")
        source.Save(path, System.Drawing.Imaging.ImageFormat.Png)
        Dim entry As New SilaArchiveEntry() With {.FileName = System.IO.Path.GetFileName(path), .FileType = ".png", .FileGroup = "", .LocalPath = path, .LegacyImage = True, .SavedAt = DateTime.Now}
        Await SaveEntryAsync(entry)
    End Function

    ''' <summary>
    ''' Saves the files one after another; a failing file is recorded and the rest still go through.
    ''' </summary>
    Private Async Function SaveFilesAsync(ByVal files As IEnumerable(Of String)) As Task
        If busy OrElse Not EnsureWritableContext() Then Return
        busy = True
        ApplyAvailability("جارٍ حفظ الملفات…")
        Dim failures As New List(Of String)()
        Try
            For Each file In files
                Try
                    ' staging.Capture builds the entry on a worker thread before the store insert.
                    Dim entry = Await Task.Run(Function() staging.Capture(file, ""))
                    Await SaveEntryCoreAsync(entry)
                Catch ex As Exception
                    failures.Add(System.IO.Path.GetFileName(file) & ": " & ex.Message)
                End Try
            Next
        Finally
            ' Cleared in Finally so the control is never left stuck in the busy state.
            busy = False
        End Try
        ' Example: five files with two failures show the "2 ..." status, then a message listing
        ' each failed name with its error.
        ApplyAvailability(If(failures.Count = 0, "حُفظت المرفقات.", failures.Count.ToString() & " ملف لم يُحفظ."))
        If failures.Count > 0 Then
            XtraMessageBox.Show(Me, String.Join(vbCrLf, failures), "ملفات لم تُضف", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' Reloads even if every file failed, so the tiles match the store.
        ReloadAsync()
    End Function

    Private Async Function SaveEntryAsync(ByVal entry As SilaArchiveEntry) As Task
        ' busy is cleared in Finally, so on failure the exception reaches the caller
        ' (ImportDataAsync, which calls ShowError) with the buttons restored; the saved status
        ' appears only on success.
        busy = True
        ApplyAvailability("جارٍ حفظ «" & entry.FileName & "»…")
        Try
            Await SaveEntryCoreAsync(entry)
        Finally
            busy = False
            ApplyAvailability(Nothing)
        End Try
        ApplyAvailability("حُفظ الملف «" & entry.FileName & "».")
        ReloadAsync()
    End Function

    Private Async Function SaveEntryCoreAsync(ByVal entry As SilaArchiveEntry) As Task
        Dim store = CreateStore(boundId, boundType, boundSource)
        ' The insert runs on a worker thread and its returned value becomes the entry's IDNumber.
        entry.IDNumber = Await Task.Run(Function() store.Insert(entry))
        Try
            ' A failed history write is ignored so that a stored attachment is not reported as
            ' failed.
            SetUserHistory(boundType, boundId, "إضافة مستند للأرشيف", entry.FileName)
        Catch ex As Exception
        End Try
        If Not SilaArchivePreparePolicy.Automatic() Then Return
        ' Files that VelratoArchiveAudioPlayer.Supports accepts get no content preparation.
        entry.PrepareContent = Not VelratoArchiveAudioPlayer.Supports(entry.FileName)
        entry.PreparationChosen = True
        Await SilaArchivePreparation.QueueAsync(entry, Nothing, SilaArchiveStorageKind.Document, Nothing)
        ' A preparation problem is shown in the status label but does not undo or fail the save.
        If entry.PreparationError.Length > 0 Then StatusLabel.Text = entry.PreparationError
    End Function

    Private Sub BtnScan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnScan.Click
        OpenArchiveDialog()
    End Sub

    Private Sub BtnOpenArchive_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOpenArchive.Click
        OpenArchiveDialog()
    End Sub

    ' نافذة الأرشيف تبقى الملاذ الكامل، لذا نعيد تحميل الشريط بعد إغلاقها.
    Private Sub OpenArchiveDialog()
        If busy Then Return
        If boundId <= 0 Then
            StatusLabel.Text = "احفظ السجل أولًا لإضافة المرفقات."
            Return
        End If
        Try
            SilaArchiveLauncher.Open(FindForm(), boundType, boundId, boundTitle, boundSource, False, Nothing)
            ReloadAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Function FocusedItem() As VelratoAttachmentTileItem
        ' Returns Nothing when no tile is focused or the focused row is not an item.
        Return TryCast(Tiles.GetFocusedRow(), VelratoAttachmentTileItem)
    End Function

    Private Sub Tiles_ItemDoubleClick(ByVal sender As Object, ByVal e As WinExplorerViewItemDoubleClickEventArgs) Handles Tiles.ItemDoubleClick
        ' Only left-button double clicks open the file.
        If e.MouseInfo.Button = MouseButtons.Left Then OpenEntry(FocusedItem())
    End Sub

    Private Sub AttachmentMenu_BeforePopup(ByVal sender As Object, ByVal e As EventArgs) Handles AttachmentMenu.BeforePopup
        Dim item = FocusedItem()
        MenuOpen.Enabled = item IsNot Nothing
        MenuSaveAs.Enabled = item IsNot Nothing
        ' Delete also requires delete permission; open and save-as only need a focused tile.
        MenuDelete.Enabled = item IsNot Nothing AndAlso CanDelete()
    End Sub

    Private Sub MenuOpen_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles MenuOpen.ItemClick
        OpenEntry(FocusedItem())
    End Sub

    Private Sub MenuSaveAs_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles MenuSaveAs.ItemClick
        SaveEntryAs(FocusedItem())
    End Sub

    Private Sub MenuDelete_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles MenuDelete.ItemClick
        DeleteEntry(FocusedItem())
    End Sub

    Private Async Sub OpenEntry(ByVal item As VelratoAttachmentTileItem)
        ' Entries without a positive IDNumber are not in the store yet and are ignored.
        If busy OrElse item Is Nothing OrElse item.Entry.IDNumber <= 0 Then Return
        Dim offerSave As Boolean
        Try
            busy = True
            ApplyAvailability("جارٍ فتح «" & item.FileName & "»…")
            Dim path = Await Task.Run(Function() Materialize(item.Entry))
            ' The materialized copy goes through ExportForShell and is opened with the shell's
            ' default program for its type.
            Process.Start(New ProcessStartInfo(SilaArchiveStaging.ExportForShell(path)) With {.UseShellExecute = True})
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "UcVelratoAttachments.OpenEntry", "", Nothing)
            ' The save offer is acted on only after Finally clears busy, because SaveEntryAs
            ' returns at once while busy is True.
            offerSave = XtraMessageBox.Show(Me, "تعذر فتح الملف خارجيًا. قد لا يوجد برنامج مرتبط بهذا النوع أو منع ويندوز تشغيله." & vbCrLf & "هل تريد حفظ نسخة لاختيار البرنامج المناسب؟", "فتح خارجي", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) = DialogResult.Yes
        Finally
            busy = False
            ApplyAvailability(Nothing)
        End Try
        If offerSave Then SaveEntryAs(item)
    End Sub

    ''' <summary>
    ''' Materializes a fresh copy each time, then copies it to the chosen path, overwriting any
    ''' existing file.
    ''' </summary>
    Private Async Sub SaveEntryAs(ByVal item As VelratoAttachmentTileItem)
        If busy OrElse item Is Nothing OrElse item.Entry.IDNumber <= 0 Then Return
        Try
            busy = True
            Dim path = Await Task.Run(Function() Materialize(item.Entry))
            Using dialog As New XtraSaveFileDialog() With {.FileName = item.FileName}
                If dialog.ShowDialog(Me) = DialogResult.OK Then
                    System.IO.File.Copy(path, dialog.FileName, True)
                    StatusLabel.Text = "حُفظت نسخة من «" & item.FileName & "»."
                End If
            End Using
        Catch ex As Exception
            ShowError(ex)
        Finally
            busy = False
            ApplyAvailability(Nothing)
        End Try
    End Sub

    Private Async Sub DeleteEntry(ByVal item As VelratoAttachmentTileItem)
        If busy OrElse item Is Nothing OrElse item.Entry.IDNumber <= 0 Then Return
        Try
            ' Permission is checked again here, not just through the menu state; the exception
            ' goes to ShowError.
            If Not CanDelete() Then Throw New UnauthorizedAccessException("ليس لديك صلاحية حذف الأرشيف.")
            If XtraMessageBox.Show(Me, "هل تريد حذف الملف «" & item.FileName & "»؟", "تأكيد الحذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Return
            Dim reason = XtraInputBox.Show("سبب الحذف", "الأرشيف", "")
            ' Cancelling or leaving the reason blank aborts without deleting.
            If String.IsNullOrWhiteSpace(reason) Then Return
            ' Copies the ID into a local before the worker thread runs.
            Dim id = item.Entry.IDNumber
            Await Task.Run(Sub() CreateStore(boundId, boundType, boundSource).Delete(id, reason, False))
            Try
                SetUserHistory(boundType, boundId, "حذف من الأرشيف", "حذف الملف «" & item.FileName & "»")
            Catch ex As Exception
            End Try
            ReloadAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ' فتح الملف يتم دائمًا من نسخة في مساحة مؤقتة.
    Private Function Materialize(ByVal entry As SilaArchiveEntry) As String
        ' Each call writes a new copy into staging and records its path on the entry; it runs on
        ' worker threads from OpenEntry, SaveEntryAs and LoadThumbnail.
        Dim path = staging.NewPath(entry.FileName)
        CreateStore(boundId, boundType, boundSource).ReadToFile(entry, path)
        entry.LocalPath = path
        Return path
    End Function

    Private Async Sub LoadThumbnail(ByVal item As VelratoAttachmentTileItem)
        ' Only common raster extensions get thumbnails; all other types keep their type icon.
        If item Is Nothing OrElse item.Entry Is Nothing OrElse loadingThumbnails.Contains(item) OrElse Not (New String() {".jpg", ".jpeg", ".png", ".bmp", ".tif", ".tiff", ".gif"}).Contains(item.Entry.FileType.ToLowerInvariant()) Then Return
        loadingThumbnails.Add(item)
        ' Captured before waiting on the gate, so loads queued behind it for a replaced list are
        ' dropped once Publish bumps the counter.
        Dim version = loadVersion
        Await thumbnailGate.WaitAsync()
        Dim thumbnail As Image = Nothing
        Try
            If version <> loadVersion OrElse disposedDrawer Then Return
            thumbnail = Await Task.Run(Function()
                                           Dim path = Materialize(item.Entry)
                                           ' Files over 20 MiB (20971520 bytes) or images over
                                           ' 30,000,000 pixels return Nothing and keep the type
                                           ' icon.
                                           If New System.IO.FileInfo(path).Length > 20971520 Then Return Nothing
                                           Using original = Image.FromFile(path)
                                               If CLng(original.Width) * CLng(original.Height) > 30000000 Then Return Nothing
                                               ' Width is fixed at 96 and height keeps the ratio: a
                                               ' 4000x3000 image gives 96*3000/4000 = 72; Math.Max
                                               ' keeps very wide images at least one pixel high.
                                               Return original.GetThumbnailImage(96, Math.Max(1, CInt(96.0 * original.Height / original.Width)), Nothing, IntPtr.Zero)
                                           End Using
                                       End Function)
            If thumbnail IsNot Nothing AndAlso version = loadVersion AndAlso Not disposedDrawer Then
                If Not typeIcons.Values.Contains(item.Thumbnail) Then item.Thumbnail.Dispose()
                item.Thumbnail = thumbnail
                ' The item now owns the image, so clearing the local stops Finally from disposing
                ' it; a stale result is still disposed there.
                thumbnail = Nothing
                thumbnailCache.Enqueue(item)
                ' Example: enqueuing the 161st thumbnail evicts the oldest item, disposes its
                ' image and restores its type icon; that item stays in loadingThumbnails, so it is
                ' not loaded again until the next Publish.
                Do While thumbnailCache.Count > 160
                    Dim evicted = thumbnailCache.Dequeue()
                    If evicted.Thumbnail IsNot Nothing AndAlso Not typeIcons.Values.Contains(evicted.Thumbnail) Then evicted.Thumbnail.Dispose()
                    evicted.Thumbnail = TypeIcon(evicted.Entry.FileType)
                Loop
                FilesGrid.RefreshDataSource()
            End If
        Catch ex As Exception
        Finally
            If thumbnail IsNot Nothing Then thumbnail.Dispose()
            ' Released in Finally, including on the early Return after the version check, so later
            ' loads are not blocked.
            thumbnailGate.Release()
        End Try
    End Sub

    ' أيقونة توضيحية مولَّدة لكل نوع: ورقة مع امتداد نوع الملف. تُخزَّن مؤقتًا لنوع الملف ولا
    ' يرمى عنها أي تفاصيل أخرى، لذا فإن آلاف المرفقات تستخدم أيقونة واحدة لكل امتداد فقط.
    Private Function TypeIcon(ByVal extension As String) As Image
        ' Keys are lowercased and Nothing becomes an empty key, so ".PNG" and ".png" share one
        ' icon.
        Dim key = If(extension, "").ToLowerInvariant()
        Dim icon As Image = Nothing
        If typeIcons.TryGetValue(key, icon) Then Return icon
        Dim bitmap = New Bitmap(96, 96)
        Using g = Graphics.FromImage(bitmap), pen As New Pen(Color.SteelBlue, 3.0F), body As New SolidBrush(Color.White), inkBrush As New SolidBrush(Color.SteelBlue), inkFont As New Font("Segoe UI", 13.0F, FontStyle.Bold)
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            Dim page = {New Point(22, 8), New Point(57, 8), New Point(75, 27), New Point(75, 87), New Point(22, 87)}
            g.FillPolygon(body, page)
            g.DrawPolygon(pen, page)
            g.DrawLines(pen, {New Point(57, 8), New Point(57, 27), New Point(75, 27)})
            Dim label = key.TrimStart("."c).ToUpperInvariant()
            ' The label is cut to five characters: ".xlsx" shows XLSX, ".backup" shows BACKU.
            If label.Length > 5 Then label = label.Substring(0, 5)
            Using format As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(label, inkFont, inkBrush, New RectangleF(4, 36, 88, 34), format)
            End Using
        End Using
        ' The bitmap stays owned by the dictionary until ReleaseDrawer disposes it.
        typeIcons(key) = bitmap
        Return bitmap
    End Function

    ' كل بطاقة تملك صورتها الصغيرة الخاصة ـ نحرّر الخاصة بها، لا المشتركة بين الامتدادات.
    Private Sub DisposeItemThumbnails()
        For Each item In items
            If item.Thumbnail IsNot Nothing AndAlso Not typeIcons.Values.Contains(item.Thumbnail) Then item.Thumbnail.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Runs once; bumping loadVersion makes any in-flight reload or thumbnail result stale, and
    ''' item thumbnails are disposed before the icons because that step uses typeIcons to recognize
    ''' shared images.
    ''' </summary>
    Friend Sub ReleaseDrawer()
        If disposedDrawer Then Return
        disposedDrawer = True
        loadVersion += 1
        DisposeItemThumbnails()
        For Each icon In typeIcons.Values
            icon.Dispose()
        Next
        typeIcons.Clear()
        staging.Dispose()
    End Sub

    Private Sub OnUi(ByVal action As System.Action)
        ' Results are posted with BeginInvoke; the catches cover the handle or control going away
        ' between the check and the call.
        If disposedDrawer OrElse IsDisposed OrElse Not IsHandleCreated Then Return
        Try
            BeginInvoke(action)
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub ShowError(ByVal ex As Exception)
        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "UcVelratoAttachments", Me, ex.Message, MessageBoxIcon.Exclamation, "")
    End Sub

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As SvgImage
        ' Treats the resource string as SVG markup, encoded as UTF-8 before parsing.
        Return SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Applies a shared header-button look: 104x30, light paint style, a 16-pixel SVG icon on the
    ''' right, and no tab stop.
    ''' </summary>
    Private Shared Sub ConfigureHeaderButton(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(104, 30)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0F)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.TabStop = False
    End Sub

    ''' <summary>
    ''' Sets the identity, caption, hint and a 16-pixel SVG icon of a popup menu item.
    ''' </summary>
    Private Shared Sub ConfigureMenuItem(item As BarButtonItem, name As String, id As Integer, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        item.Name = name
        item.Id = id
        item.Caption = caption
        item.Hint = hint
        item.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        item.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
    End Sub
End Class
