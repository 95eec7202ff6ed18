' Handles the commands that send selected archive entries out of the form (open in the associated
' program, copy to the clipboard, save copies) and loads the in-form preview of one entry. Both
' paths first turn an entry into a local file through MaterializeAsync or Materialize, then pass
' that path to the shell, the clipboard, the file system or a viewer control. ExportClicked uses
' the shared busy flag to block other commands while it runs. PreviewAsync uses a version counter
' and previewGate so that only the newest selection may update the viewers.
Imports System.Collections.Specialized
Imports DevExpress.XtraEditors
Imports Image = System.Drawing.Image

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Preview and export commands"

    Private Async Sub ExportClicked(sender As Object, e As EventArgs) Handles BtnCopy.Click, BtnExport.Click, BtnOpen.Click
        ' Clicks are ignored while another command or a scan runs. busy is set below and cleared
        ' in Finally, so clicks that arrive during the awaits are dropped.
        If busy OrElse scanning Then Exit Sub
        Dim entries = SelectedEntries()
        ' Open works on exactly one entry. The count is checked before Nothing entries are
        ' filtered out.
        If sender Is BtnOpen AndAlso entries.Count <> 1 Then Exit Sub
        entries = entries.Where(Function(x) x IsNot Nothing).ToList()
        If entries.Count = 0 Then Exit Sub
        Dim retryExport As Boolean
        Try
            EnsureContext(False)
            DemandCenterExport()
            busy = True
            ApplyAvailability()
            Dim stagedPaths As StringCollection = Nothing
            If sender Is BtnOpen OrElse sender Is BtnCopy Then
                stagedPaths = New StringCollection()
                For Each entry In entries
                    ' Entries are staged one at a time, in selection order, so stagedPaths(i)
                    ' matches entries(i). The clipboard image relies on this for stagedPaths(0).
                    stagedPaths.Add(Await MaterializeAsync(entry))
                Next
            End If
            If sender Is BtnOpen Then
                ' UseShellExecute is required so the operating system opens the file with its
                ' associated program instead of starting it as a process.
                Process.Start(New ProcessStartInfo(SilaArchiveStaging.ExportForShell(stagedPaths(0))) With {.UseShellExecute = True})
            ElseIf sender Is BtnCopy Then
                Dim shellItems = New StringCollection()
                For Each path In stagedPaths
                    shellItems.Add(SilaArchiveStaging.ExportForShell(path))
                Next
                Dim data As New DataObject()
                data.SetFileDropList(shellItems)
                ' Only a single image entry also gets bitmap data, so image editors can paste
                ' pixels while file managers still receive the file drop list.
                If entries.Count = 1 AndAlso {".png", ".jpg", ".jpeg", ".gif", ".bmp", ".tif", ".tiff"}.Contains(entries(0).FileType.ToLowerInvariant()) Then
                    ' The clipboard gets a Bitmap copy, so the source image, which Image.FromFile
                    ' keeps locked, can be disposed. Passing True keeps the clipboard data after
                    ' this form closes.
                    Using source = Image.FromFile(stagedPaths(0)), clipImage As New Bitmap(source)
                        data.SetImage(clipImage)
                        Clipboard.SetDataObject(data, True)
                    End Using
                Else
                    Clipboard.SetDataObject(data, True)
                End If
            Else
                If entries.Count = 1 Then
                    Dim sourcePath = Await MaterializeAsync(entries(0))
                    Using dialog As New XtraSaveFileDialog()
                        dialog.FileName = IO.Path.GetFileName(sourcePath)
                        ' Overwrite is allowed here because the user picked the destination name.
                        If dialog.ShowDialog(Me) = DialogResult.OK Then IO.File.Copy(sourcePath, dialog.FileName, True)
                    End Using
                Else
                    Using dialog As New FolderBrowserDialog()
                        dialog.Description = "مجلد تصدير الملفات المحددة"
                        ' Cancelling exits inside the Try, so Finally still clears busy.
                        If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                        For Each entry In entries
                            Dim sourcePath = Await MaterializeAsync(entry)
                            Dim destination = IO.Path.Combine(dialog.SelectedPath, IO.Path.GetFileName(sourcePath))
                            Dim index = 1
                            ' Name clashes get a numbered suffix. If report.pdf exists, the next
                            ' tries are "report (1).pdf", then "report (2).pdf", until one is
                            ' free. The copy then passes False, so an existing file is never
                            ' replaced.
                            While IO.File.Exists(destination)
                                destination = IO.Path.Combine(dialog.SelectedPath, IO.Path.GetFileNameWithoutExtension(sourcePath) & " (" & index.ToString() & ")" & IO.Path.GetExtension(sourcePath))
                                index += 1
                            End While
                            IO.File.Copy(sourcePath, destination, False)
                        Next
                    End Using
                End If
            End If
        Catch ex As Exception
            ' A failed Open is logged and offers a save-a-copy fallback. The other commands only
            ' show the error.
            If sender Is BtnOpen Then
                VelratoFailureDiagnostics.Capture(ex, "FrmScanner.ExportClicked", "", Nothing)
                retryExport = XtraMessageBox.Show("تعذر فتح الملف خارجيًا. قد لا يوجد برنامج مرتبط بهذا النوع أو منع ويندوز تشغيله." & Environment.NewLine &
                                                  "هل تريد حفظ نسخة لاختيار البرنامج المناسب؟", "فتح خارجي",
                                                  MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes
            Else
                ShowError(ex)
            End If
        Finally
            busy = False
            ApplyAvailability()
        End Try
        ' The retry runs after Finally has reset busy; otherwise the new click would stop at the
        ' first check.
        If retryExport Then BtnExport.PerformClick()
    End Sub

    Private Async Function PreviewAsync(entry As SilaArchiveEntry) As Task
        ' Each call takes a new version number, and every check after an await compares against
        ' it. If A is selected (version 5) and then B (version 6), A's load sees 5 <> 6 and leaves
        ' the viewers alone.
        previewVersion += 1
        Dim version = previewVersion
        currentEntry = entry
        ClearPreview()
        Await LoadReviewAsync()
        If version <> previewVersion OrElse disposedArchive Then Exit Function
        ' No entry means the workspace returns to the folder view of the current group.
        If entry Is Nothing Then
            ShowArchiveFolder(selectedGroup, False)
            Exit Function
        End If
        FolderGrid.Visible = False
        WorkspaceBack.Enabled = True
        EmptyPreview.Text = "جارٍ تحميل " & entry.FileName & "…"
        ' The gate makes loads run one at a time. It is acquired before the Try, so every path
        ' through the Try releases it exactly once. The earlier exits happen before the wait and
        ' need no release.
        Await previewGate.WaitAsync()
        Try
            If version <> previewVersion OrElse disposedArchive Then
                Exit Function
            End If
            ' Staging runs on a worker thread so the UI stays responsive.
            Dim path = Await Task.Run(Function() Materialize(entry))
            If version <> previewVersion OrElse disposedArchive Then
                Exit Function
            End If
            ' Non-audio files over 50 MiB (52,428,800 bytes) are refused for inline preview.
            If Not VelratoArchiveAudioPlayer.Supports(path) AndAlso New IO.FileInfo(path).Length > 50 * 1024 * 1024 Then
                Throw New IO.IOException("الملف كبير للمعاينة الداخلية؛ استخدم فتح خارجي أو حفظ نسخة.")
            End If
            Select Case IO.Path.GetExtension(path).ToLowerInvariant()
                Case ".wav", ".mp3", ".m4a"
                    ' Entries with a positive IDNumber get their caption from archiveStore on a
                    ' worker thread; other entries show their file name.
                    Dim sourcePath = If(entry.IDNumber > 0,
                                        Await Task.Run(Function() archiveStore.AudioCaption(entry)),
                                        entry.FileName)
                    If version <> previewVersion OrElse disposedArchive Then
                        Exit Function
                    End If
                    AudioPreview.OpenAudio(path, sourcePath)
                    AudioPreview.Visible = True
                    AudioPreview.BringToFront()
                Case ".png", ".jpg", ".jpeg", ".gif", ".bmp", ".tif", ".tiff"
                    currentImage = Image.FromFile(path)
                    ' CLng keeps the multiplication from overflowing Integer. For example, 10,000
                    ' × 7,000 = 70,000,000 pixels exceeds the limit and is rejected.
                    If CLng(currentImage.Width) * currentImage.Height > 60000000L Then
                        Throw New IO.IOException("أبعاد الصورة كبيرة للمعاينة الداخلية.")
                    End If
                    ' The frame count uses the first frame dimension, which covers animated GIFs
                    ' and multi-page TIFFs. Display always restarts at frame 0.
                    imageFrames = currentImage.GetFrameCount(New System.Drawing.Imaging.FrameDimension(currentImage.FrameDimensionsList(0)))
                    imageFrame = 0
                    ShowImageFrame()
                    DocumentImage.Visible = True
                    DocumentImage.BringToFront()
                Case ".pdf"
                    PdfPreview.LoadDocument(path)
                    PdfPreview.ZoomMode = DevExpress.XtraPdfViewer.PdfZoomMode.PageLevel
                    PdfPreview.Visible = True
                    PdfPreview.BringToFront()
                Case ".doc", ".docx", ".rtf"
                    WordPreview.LoadDocument(path)
                    WordPreview.Visible = True
                    WordPreview.BringToFront()
                Case ".xls", ".xlsx", ".csv"
                    ExcelPreview.LoadDocument(path)
                    ExcelPreview.Visible = True
                    ExcelPreview.BringToFront()
                Case Else
                    EmptyPreview.Text = entry.FileName & Environment.NewLine &
                                        "المعاينة غير متاحة لهذا النوع." & Environment.NewLine &
                                        "يمكنك فتحه بالبرنامج الافتراضي أو حفظ نسخة."
            End Select
            ' The placeholder is hidden only when a viewer actually took the file. Unknown types
            ' keep the message set above.
            If AudioPreview.Visible OrElse currentImage IsNot Nothing OrElse PdfPreview.Visible OrElse
               WordPreview.Visible OrElse ExcelPreview.Visible Then EmptyPreview.Visible = False
            WorkspacePath.Text = $"الأرشيف / {entry.FileName} — {entry.RevisionCaption}"
            UpdatePreviewCommands()
        Catch ex As Exception
            ' Failures from a load that was already replaced by a newer selection are dropped, so
            ' they cannot overwrite the newer preview.
            If version = previewVersion AndAlso Not disposedArchive Then
                ClearPreview()
                EmptyPreview.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                    ex, "FrmScanner.PreviewAsync", entry.FileName & Environment.NewLine &
                    ex.Message & Environment.NewLine &
                    "يمكنك حفظ نسخة أو فتح الملف خارجيًا.")
            End If
        Finally
            previewGate.Release()
            If disposedArchive Then staging.Dispose()
        End Try
    End Function

#End Region

End Class
