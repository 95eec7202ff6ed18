' Shows thumbnails for archive grid rows, decides whether the audio-recording button appears, and
' adds files to the archive by drag-drop or paste. Background work checks the shared `generation`
' value before and after each await, so results from an older search are dropped, and checks the
' `closed` flag so nothing touches a closed form. `thumbnailGate` and the `loading` set limit how
' many thumbnails load at once and stop the same one loading twice. A drop either copies or moves
' files already in the archive to another folder, or passes outside files and clipboard images
' through `ImportDataAsync` into the record dialog.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports ZaldaTor.Core

Partial Public Class FrmArchiveCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The load key joins the generation with the file identity, so the same file can load again
    ''' after a new search starts a new generation.
    ''' </summary>
    Private Async Sub LoadThumbnail(ByVal row As SilaArchiveCenterRow)
        If row Is Nothing OrElse row.ThumbnailLoaded OrElse closed OrElse store Is Nothing Then Return
        Dim loadKey As String = generation.ToString() & ":" & row.File.Identity
        ' Only the listed image and PDF types get thumbnails. Other types return without setting
        ' `ThumbnailLoaded`, so later calls check them again.
        If loading.Contains(loadKey) OrElse
           Not New String() {".png", ".jpg", ".jpeg", ".bmp", ".tif", ".tiff", ".pdf"}.Contains(row.File.FileType.ToLowerInvariant()) Then Return
        loading.Add(loadKey)
        Dim token = generation
        Dim thumbnail As Image = Nothing
        ' Yielding first lets the caller go on before this call queues on the gate.
        Await Task.Yield()
        Await thumbnailGate.WaitAsync()
        Try
            ' This is checked again after the gate wait, because the form may have closed or a new
            ' search started while this call was queued. The Return still runs the Finally block,
            ' which releases the gate.
            If closed OrElse token <> generation Then Return
            thumbnail = Await Task.Run(Function()
                                           Dim stream = store.OpenSealedStream(row.File.Identity, staging)
                                           Return VelratoArchiveMediaProcessor.Thumbnail(stream, row.File.FileType)
                                       End Function)
            PublishThumbnail(row, thumbnail, token)
        Catch
        Finally
            If thumbnail IsNot Nothing Then thumbnail.Dispose()
            ' Setting the flag even after a failure means a file that fails once is not tried
            ' again in this row.
            row.ThumbnailLoaded = True
            loading.Remove(loadKey)
            thumbnailGate.Release()
            ' If the form closed while this load ran, the shared staging is disposed here, after
            ' the load has finished using it.
            If closed Then staging.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' The button is hidden first and is shown only if `AuthorizeScope` for "Add" finishes without
    ''' an exception and no newer generation has started. The target is the current folder when its
    ''' ID is positive, otherwise the first selected file.
    ''' </summary>
    Private Async Function CheckAudioAvailabilityAsync() As Task
        RecordAudio.Visible = False
        If store Is Nothing OrElse closed Then Return
        Dim token = generation
        Dim target As VelratoArchiveFileRef = If(currentFilter.FolderID <= 0L, SelectedFiles().FirstOrDefault(),
            New VelratoArchiveFileRef With {.Storage = SilaArchiveStorageKind.General, .SourceKey = "general",
                .DocumentID = currentFilter.FolderID, .DocumentType = -2147483000L})
        If target Is Nothing Then Return
        Try
            Await Task.Run(Sub()
                               Using connection = store.OpenConnection()
                                   store.AuthorizeScope(connection, Nothing, target, "Add")
                               End Using
                           End Sub)
            If closed OrElse token <> generation Then Return
            RecordAudio.Visible = True
        Catch ex As Exception
            If Not closed Then RecordAudio.ToolTip = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "لا تتوفر صلاحية التسجيل الصوتي هنا.")
        End Try
    End Function


    ''' <summary>
    ''' On the tree, the target folder comes from the node under the pointer, or 0 if that node
    ''' carries no search request. On the grid, it is the current filter's folder.
    ''' </summary>
    Private Async Sub CenterDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles NavigationTree.DragDrop, FileGrid.DragDrop
        Try
            Dim selectedFolderId = currentFilter.FolderID
            If sender Is NavigationTree Then
                Dim node = NavigationTree.CalcHitInfo(NavigationTree.PointToClient(New Point(e.X, e.Y))).Node
                Dim request = TryCast(node?.Tag, VelratoArchiveSearchRequest)
                selectedFolderId = If(request Is Nothing, 0L, request.FolderID)
            End If
            If e.Data.GetDataPresent("VelratoArchiveCenterFiles") Then
                Dim rows = TryCast(e.Data.GetData("VelratoArchiveCenterFiles"), List(Of VelratoArchiveFileRef))
                If rows Is Nothing OrElse selectedFolderId <= 0 Then Throw New InvalidOperationException("أسقط الملفات على مجلد عام محفوظ.")
                ' Files dragged from inside the archive are moved when the drop effect is Move,
                ' and copied otherwise.
                Await Task.Run(Sub() store.CopyOrMove(rows, selectedFolderId, e.Effect = DragDropEffects.Move))
                RefreshFiles.PerformClick()
            ElseIf sender Is NavigationTree AndAlso selectedFolderId <= 0 Then
                Throw New InvalidOperationException("لإضافة ملفات لمستند افتح أرشيف سجله أولًا، أو أسقطها على مجلد عام محدد.")
            Else
                Await ImportDataAsync(e.Data, selectedFolderId)
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Authorization is checked before anything is staged, so a refusal throws to the caller before
    ''' the dialog opens. For example, folder 12 gives a general reference with DocumentID 12, while
    ''' folder 0 with no selection throws.
    ''' </summary>
    Private Async Function ImportDataAsync(ByVal data As IDataObject, ByVal folder As Long) As Task
        If data Is Nothing Then Return
        Dim selected = SelectedFiles()
        Dim target As VelratoArchiveFileRef = If(folder <= 0L, selected.FirstOrDefault(),
            New VelratoArchiveFileRef With {.Storage = SilaArchiveStorageKind.General, .SourceKey = "general",
                .DocumentID = folder, .DocumentType = -2147483000L})
        If target Is Nothing Then Throw New InvalidOperationException("اختر مجلدًا عامًا أو سجلًا محفوظًا قبل الإضافة.")
        Using authorized = store.OpenConnection()
            store.AuthorizeScope(authorized, Nothing, target, "Add")
        End Using
        Using staging = New SilaArchiveStaging()
            Dim linkedData As New DataObject()
            If data.GetDataPresent(DataFormats.FileDrop) Then
                Dim linkedFiles = DirectCast(data.GetData(DataFormats.FileDrop), String())
                Dim unavailable As New List(Of String)()
                Dim paths = Await Task.Run(Function()
                    Dim acceptedExtensions = New HashSet(Of String)(VelratoArchiveMediaProcessor.AllowedExtensions, StringComparer.OrdinalIgnoreCase)
                    Return linkedFiles.SelectMany(Function(item)
                        Dim isDirectory As Boolean
                        Try
                            isDirectory = IO.Directory.Exists(item)
                        Catch
                            isDirectory = False
                        End Try
                        If Not isDirectory Then
                            ' A path that is not a folder is kept only if its extension is allowed
                            ' (ignoring case), it exists and it is not empty. Anything else is
                            ' listed for the warning.
                            If acceptedExtensions.Contains(IO.Path.GetExtension(item)) AndAlso IO.File.Exists(item) AndAlso New IO.FileInfo(item).Length > 0 Then
                                Return {item}
                            End If
                            unavailable.Add(item)
                            Return Array.Empty(Of String)()
                        End If
                        VelratoArchiveMediaProcessor.FilesInFolder(item).ToList().ForEach(AddressOf staging.Add)
                        ' Each folder returns all staged paths so far, and `Distinct` removes the
                        ' repeats when several folders are dropped.
                        Return staging.Paths
                    End Function).Distinct().ToArray()
                End Function)
                If paths.Length = 0 Then Throw New InvalidOperationException("المجلدات والروابط ليست ملفات قابلة للإضافة.")
                If unavailable.Count > 0 Then XtraMessageBox.Show(Me, "تم الاحتفاظ بالملفات المتاحة. تعذرت إضافة:" & vbCrLf & String.Join(vbCrLf, unavailable), "إضافة الملفات")
                linkedData.SetData(DataFormats.FileDrop, paths)
            ElseIf data.GetDataPresent(DataFormats.Bitmap) Then
                ' The clipboard bitmap is saved as a PNG in staging, so the dialog receives it as
                ' an ordinary file drop.
                Using capturedImage = CType(data.GetData(DataFormats.Bitmap), Image)
                    Dim capturedPath = staging.NewPath("صورة الحافظة.png")
                    capturedImage.Save(capturedPath, Imaging.ImageFormat.Png)
                    linkedData.SetData(DataFormats.FileDrop, {capturedPath})
                End Using
            Else
                Return
            End If
            Using importer = New FrmArchiveRecord()
                importer.ConfigureCenter(store, target)
                ' The import runs only if the dialog raises `ArchiveReady`. The staged files stay
                ' available until the dialog closes and staging is disposed.
                AddHandler importer.ArchiveReady, Sub(ignoredSender, ignoredEvent) store.Import(importer.BuildRequest(linkedData))
                importer.ShowDialog(Me)
            End Using
        End Using
        RefreshFiles.PerformClick()
    End Function


    Private Async Sub PasteIntoArchive()
        Try
            Await ImportDataAsync(Clipboard.GetDataObject(), currentFilter.FolderID)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stopping the delay timer cancels any pending delayed search, and the page resets to the
    ''' first page before searching.
    ''' </summary>
    Private Async Sub RestartSearch()
        searchDelay.Stop()
        currentPage = 0
        Await SearchAsync()
    End Sub


End Class
