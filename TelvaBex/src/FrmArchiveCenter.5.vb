' Event handlers for the archive form's toolbar actions: opening, exporting or sending selected
' files, creating a folder, editing file metadata, and preparing files for local search. Each
' handler does its store work inside Task.Run and then refreshes the tree or the search results on
' the UI thread. The handlers share the form's store, staging and binding fields, and any
' exception is shown through ErrorMessage instead of escaping the Async Sub.
Imports System.IO
Imports System.IO.Compression
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraPrinting
Imports ZaldaTor
Partial Public Class FrmArchiveCenter
    Inherits XtraForm

    Private Async Sub OpenFileClicked(sender As Object, e As EventArgs) Handles OpenFile.Click
        Dim selected = SelectedFiles()
        ' Opening needs exactly one selected file; zero or several selections do nothing.
        If selected.Count <> 1 Then Return
        Try
            ' Materialize returns a local path inside the form-level staging, and UseShellExecute
            ' lets the shell open that path with the file's associated program.
            Dim localPath = Await Task.Run(Function() store.Materialize(selected(0), staging))
            Process.Start(New ProcessStartInfo(localPath) With {.UseShellExecute = True})
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Async Sub CreateFolderClicked(sender As Object, e As EventArgs) Handles NewFolder.Click
        Try
            Dim folderName = XtraInputBox.Show(Me, "اسم المجلد", "مجلد عام جديد", "")
            If String.IsNullOrWhiteSpace(folderName) Then Return
            Await Task.Run(Function() store.CreateFolder(0, folderName))
            ' Reloading the tree after creation is what makes the new folder appear.
            Await ReloadTreeAsync()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Async Sub MetadataClicked(sender As Object, e As EventArgs) Handles EditMetadata.Click
        Dim selected = SelectedFiles()
        If selected.Count <> 1 Then Return
        Try
            Dim title = XtraInputBox.Show(Me, "العنوان", "بيانات الملف", selected(0).Title)
            ' A blank title cancels before the description prompt is shown, but a blank
            ' description is still saved.
            If String.IsNullOrWhiteSpace(title) Then Return
            Dim description = XtraInputBox.Show(Me, "وصف اختياري", "بيانات الملف", selected(0).Description)
            Await Task.Run(Sub() store.SaveMetadata(selected(0), title, description))
            ' Re-running the search shows the saved title and description in the results.
            Await SearchAsync()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both buttons share this handler, and each branch below is picked by comparing sender with
    ''' ExportFiles or SendWhatsApp.
    ''' </summary>
    Private Async Sub ExportClicked(sender As Object, e As EventArgs) Handles ExportFiles.Click, SendWhatsApp.Click
        Dim selected = SelectedFiles()
        If selected.Count = 0 Then Return
        Try
            ' This local staging hides the form field, so files materialized here belong to a
            ' staging scope that ends once the WhatsApp dialog closes.
            Using staging = New SilaArchiveStaging()
                Dim attachments = New List(Of SilaWhatsAppArchiveFile)()
                Dim targetDirectory = ""
                If sender Is ExportFiles Then
                    Using dialog = New FolderBrowserDialog() With {.Description = "مجلد تصدير المحدد"}
                        ' Cancelling the folder dialog leaves the handler before any file is
                        ' materialized.
                        If dialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return
                        targetDirectory = dialog.SelectedPath
                    End Using
                End If
                For Each item In selected
                    Dim localPath = Await Task.Run(Function() store.Materialize(item, staging))
                    If sender Is ExportFiles Then
                        Dim destination = Path.Combine(targetDirectory, Path.GetFileName(localPath))
                        ' On a name clash, the FileID and six hex digits of a new GUID are added:
                        ' with report.pdf already present and FileID 42, the copy becomes
                        ' something like report-42-1f3a9c.pdf.
                        If File.Exists(destination) Then destination = Path.Combine(targetDirectory, Path.GetFileNameWithoutExtension(localPath) & "-" & item.FileID.ToString() & "-" & Guid.NewGuid().ToString("N").Substring(0, 6) & Path.GetExtension(localPath))
                        ' With overwrite False, the copy throws if the destination still exists,
                        ' and ErrorMessage reports it.
                        File.Copy(localPath, destination, False)
                    Else
                        ' An empty RevisionID marks the original file, while any other value adds
                        ' the version number to the attachment name.
                        Dim stagedPath = staging.NewPath(Path.GetFileNameWithoutExtension(localPath) & If(item.RevisionID = Guid.Empty, " — الأصل", " — إصدار " & item.VersionNumber.ToString()) & Path.GetExtension(localPath))
                        File.Copy(localPath, stagedPath)
                        ' The extension check ignores case, so .M4A and .mp3 become Audio and
                        ' every other extension becomes Document.
                        attachments.Add(New SilaWhatsAppArchiveFile(stagedPath, If({".m4a", ".mp3"}.Contains(Path.GetExtension(stagedPath).ToLowerInvariant()), "Audio", "Document"), "center:" & item.Identity))
                    End If
                Next
                If sender Is SendWhatsApp Then
                    Using dialog = New FrmWhatsAppCenter()
                        For Each item In selected
                            ' ReadFile is called with the Export right for each selected file
                            ' before the draft is handed to the dialog.
                            store.ReadFile(item, SilaArchiveFolderRights.Export)
                        Next
                        dialog.ApplyArchiveDraft(attachments, "مرفقات الأرشيف الكامل")
                        dialog.ShowDialog(Me)
                    End Using
                End If
            End Using
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Async Sub PrepareClicked(sender As Object, e As EventArgs) Handles PrepareSearch.Click
        Dim selected = SelectedFiles()
        If selected.Count = 0 Then Return
        ' The default button is Button2 (No), so pressing Enter does not start preparation.
        If XtraMessageBox.Show(Me, "تجهيز " & selected.Count.ToString() & " ملف للبحث محليًا؟ الحفظ لا يتوقف أثناء التجهيز.", "تجهيز المحتوى", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then Return
        Try
            Await Task.Run(Function() store.RequestIndex(selected))
            ' The index runtime is started after the request is queued, and the search is then
            ' refreshed.
            SilaArchiveIndexRuntime.Start(store)
            Await SearchAsync()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Async Sub PrepareAutoChanged(sender As Object, e As EventArgs) Handles PrepareAuto.CheckedChanged
        ' This skips the save while binding is set, before a store exists, or when the checkbox is
        ' not available, so only user changes are saved.
        If binding OrElse store Is Nothing OrElse Not PrepareAuto.Available Then Return
        Try
            Await Task.Run(Sub() SilaArchivePreparePolicy.Save(store.ConnectionString, PrepareAuto.Checked))
            StatusLabel.Text = If(PrepareAuto.Checked, "التجهيز التلقائي للبحث مفعّل: كل ملف جديد يُجهَّز للبحث دون سؤال.", "التجهيز التلقائي للبحث متوقف: يُسأل المستخدم قبل تجهيز كل دفعة ملفات.")
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

End Class
