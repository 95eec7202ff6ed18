' Brings files, dropped data and pasted images into the archive list. Each item is staged to a
' local path, appended to `entries`, shown and focused, and then saved, with a refresh only when
' at least one item received an `IDNumber`. The shared `busy` and `scanning` flags block new
' imports while work is under way. Per-file errors are collected and shown together in one
' warning.
Imports System.IO
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub ChooseFiles()
        ' Opening the dialog is skipped while an import or scan is in progress.
        If busy OrElse scanning Then Return
        Using dialog As New XtraOpenFileDialog With {.Multiselect = True}
            dialog.Title = "إضافة ملفات إلى الأرشيف"
            If dialog.ShowDialog(Me) = DialogResult.OK Then Await AddFilesAsync(dialog.FileNames)
        End Using
    End Sub
    Private Async Function AddFilesAsync(files As IEnumerable(Of String), Optional targetFolder As String = Nothing) As Task
        If busy OrElse scanning Then Return
        Try
            ' If the context check throws, the method returns before `busy` is set, so the flags
            ' stay unchanged.
            EnsureContext(True)
        Catch ex As Exception
            ShowError(ex)
            Return
        End Try
        ' The folder is resolved once for the whole batch: an explicit `targetFolder` wins,
        ' otherwise `AddTargetFolder()` supplies it.
        Dim groups = VelratoArchiveGroups.Normalize(If(targetFolder, AddTargetFolder()))
        Dim added As New List(Of SilaArchiveEntry)
        Dim failures As New List(Of String)
        ' `busy` is raised before the loop, and `ApplyAvailability` runs so the controls reflect
        ' it; the `Finally` block lowers it again.
        busy = True
        ApplyAvailability()
        Try
            For Each file In files
                Try
                    ' 20971520 is 20 × 1024 × 1024 bytes, so a 20971521-byte file is rejected
                    ' while exactly 20971520 passes. The limit applies only when
                    ' `serviceArchiveEnabled` is set.
                    If serviceArchiveEnabled AndAlso New FileInfo(file).Length > 20971520L Then Throw New IOException("حد مرفقات الخدمة المستوردة 20 ميجابايت.")
                    ' Capture runs on a worker thread, and the `Add` calls that follow resume
                    ' after the `Await`.
                    Dim entry = Await Task.Run(Function() staging.Capture(file, groups))
                    entries.Add(entry)
                    added.Add(entry)
                Catch ex As Exception
                    ' A failure is recorded with its file name and the loop continues with the
                    ' next file.
                    failures.Add(Path.GetFileName(file) & ": " & ex.Message)
                End Try
            Next
        Finally
            busy = False
        End Try
        If added.Count > 0 Then
            ApplyFilter()
            FocusArchiveEntry(added.Last())
            ChooseBatchPreparation()
            Await SaveEntriesAsync(added)
            ' Entries still holding `IDNumber` 0 after saving count as unsaved; an empty
            ' `ErrorText` is replaced with generic text.
            failures.AddRange(added.Where(Function(x) x.IDNumber = 0).Select(Function(x) x.FileName & ": " & If(x.ErrorText.Length = 0, "لم يُحفظ", x.ErrorText)))
            If added.Any(Function(x) x.IDNumber > 0) Then Await RefreshArchiveAsync()
        End If
        ApplyAvailability()
        If failures.Count > 0 Then XtraMessageBox.Show(Me, String.Join(vbCrLf, failures), "ملفات لم تُضف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Function

    Private Async Function AddImageAsync(source As Image, Optional targetFolder As String = Nothing) As Task
        Try
            EnsureContext(True)
        Catch ex As Exception
            ShowError(ex)
            Return
        End Try
        Dim extension As String = ".png"
        Dim imagePath = staging.NewPath("صورة-" & DateTime.Now.ToString("yyyyMMdd-HHmmss") & extension)
        source.Save(imagePath, System.Drawing.Imaging.ImageFormat.Png)
        Dim entry As New SilaArchiveEntry With {.FileName = Path.GetFileName(imagePath), .FileType = extension, .FileGroup = VelratoArchiveGroups.Normalize(If(targetFolder, AddTargetFolder())), .LocalPath = imagePath, .LegacyImage = Not serviceArchiveEnabled, .SavedAt = DateTime.Now}
        entries.Add(entry)
        ApplyFilter()
        FocusArchiveEntry(entry)
        ChooseBatchPreparation()
        Await SaveEntriesAsync(New List(Of SilaArchiveEntry) From {entry})
        ' In this single-line `If`, both colon-separated statements after `Else` run only when the
        ' save produced no ID.
        If entry.IDNumber > 0 Then Await RefreshArchiveAsync() Else ApplyAvailability() : XtraMessageBox.Show(Me, entry.FileName & ": " & If(entry.ErrorText.Length = 0, "لم يُحفظ", entry.ErrorText), "ملفات لم تُضف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Function

    Private Async Function ImportDataAsync(data As IDataObject, Optional targetFolder As String = Nothing) As Task
        If busy OrElse scanning Then Return
        Try
            EnsureContext(True)
            If data Is Nothing Then Return
            ' A file drop takes priority over a bitmap when both are present.
            If data.GetDataPresent(DataFormats.FileDrop) Then
                Await AddFilesAsync(CType(data.GetData(DataFormats.FileDrop), String()), targetFolder)
                Return
            End If
            If data.GetDataPresent(DataFormats.Bitmap) Then
                ' The image is disposed after `AddImageAsync` returns, by which point it has
                ' already been written to disk.
                Using pastedImage = CType(data.GetData(DataFormats.Bitmap), Image)
                    Await AddImageAsync(pastedImage, targetFolder)
                End Using
            Else
                StatusLabel.Text = "انسخ صورة أو ملفات من ويندوز؛ النصوص والروابط ليست مرفقات."
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Function

    Private Async Sub PasteClicked(sender As Object, e As EventArgs) Handles BtnPaste.Click
        ' The `Catch` also covers exceptions thrown by `Clipboard.GetDataObject` itself.
        Try : Await ImportDataAsync(Clipboard.GetDataObject()) : Catch ex As Exception : ShowError(ex) : End Try
    End Sub

End Class
