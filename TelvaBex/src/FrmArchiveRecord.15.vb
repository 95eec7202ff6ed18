Imports System.Collections.Specialized
Imports System.IO
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveRecord
    Inherits XtraForm

    ''' <summary>
    ''' Handles the Export, Copy and Open externally menu items. Each selected entry is first
    ''' materialized to a local file through MaterializeAsync, and the chosen action then works on
    ''' those paths.
    ''' </summary>
    Private Async Sub ExportClicked(sender As Object, e As EventArgs) Handles MenuExport.ItemClick, MenuCopy.ItemClick, MenuOpenExternal.ItemClick
        ' The busy flag is set further down while an operation runs, so a second click during an
        ' await is ignored here.
        If busy OrElse scanning Then Return
        Dim selected = SelectedEntries()
        ' Open externally needs exactly one selected item. The count is checked before Nothing
        ' entries are dropped, so a two-item selection still returns even if one of the items is
        ' Nothing.
        If sender Is MenuOpenExternal AndAlso selected.Count <> 1 Then Return
        selected = selected.Where(Function(x) x IsNot Nothing).ToList()
        If selected.Count = 0 Then Return
        ' createCopy is set only when opening externally fails and the user agrees to save a copy.
        ' It is acted on after Finally has cleared busy.
        Dim createCopy As Boolean
        Try
            ' These checks run before busy is set. If one of them throws, Catch still reports it
            ' and Finally restores availability.
            EnsureContext(False)
            DemandCenterExport()
            busy = True
            ApplyAvailability()
            Dim copiedFiles As StringCollection

            If sender Is MenuOpenExternal OrElse sender Is MenuCopy Then
                copiedFiles = New StringCollection()
                For Each entry In selected
                    ' Files are materialized one after another. MaterializeAsync serializes store
                    ' reads anyway.
                    copiedFiles.Add(Await MaterializeAsync(entry))
                Next
                If sender Is MenuOpenExternal Then
                    ' UseShellExecute hands the exported path to the shell, which opens it with
                    ' the program associated with its type.
                    Process.Start(New ProcessStartInfo(SilaArchiveStaging.ExportForShell(copiedFiles(0))) With {.UseShellExecute = True})
                Else
                    Dim fileList As New StringCollection()
                    For Each item In copiedFiles
                        fileList.Add(SilaArchiveStaging.ExportForShell(item))
                    Next
                    Dim returnedData As New DataObject()
                    returnedData.SetFileDropList(fileList)
                    ' An image is added only for a single selected entry. FileType is compared
                    ' lowercased against the dotted extensions in the list.
                    Dim ext = selected.Count = 1 AndAlso {".png", ".jpg", ".jpeg", ".gif", ".bmp", ".tif", ".tiff"}.Contains(selected(0).FileType.ToLowerInvariant())
                    If ext Then
                        ' The image is copied into a new Bitmap before it goes on the clipboard.
                        ' Image.FromFile keeps the source file locked until it is disposed.
                        ' SetDataObject with True copies the data, so the clipboard contents
                        ' outlive both Using blocks.
                        Using sourceImage As Image = Image.FromFile(copiedFiles(0))
                            Using copiedImage As New Bitmap(sourceImage)
                                returnedData.SetImage(copiedImage)
                                Clipboard.SetDataObject(returnedData, True)
                            End Using
                        End Using
                    Else
                        Clipboard.SetDataObject(returnedData, True)
                    End If
                End If
            ElseIf selected.Count = 1 Then
                Dim materializedPath = Await MaterializeAsync(selected(0))
                Using dialog As New XtraSaveFileDialog() With {.FileName = IO.Path.GetFileName(materializedPath)}
                    If dialog.ShowDialog(Me) = DialogResult.OK Then File.Copy(materializedPath, dialog.FileName, True)
                End Using
            Else
                Using chooser As New FolderBrowserDialog() With {.Description = "مجلد تصدير الملفات المحددة"}
                    ' Cancelling returns from inside the Try, so Finally still clears busy.
                    If chooser.ShowDialog(Me) <> DialogResult.OK Then Return
                    For Each entry In selected
                        Dim source = Await MaterializeAsync(entry)
                        Dim target = IO.Path.Combine(chooser.SelectedPath, IO.Path.GetFileName(source))
                        Dim counter = 1
                        ' The counter restarts for each entry. Example: if "scan.pdf" exists, the
                        ' file becomes "scan (1).pdf"; if that also exists, it becomes "scan
                        ' (2).pdf".
                        While File.Exists(target)
                            target = IO.Path.Combine(chooser.SelectedPath, IO.Path.GetFileNameWithoutExtension(source) & " (" & counter.ToString() & ")" & IO.Path.GetExtension(source))
                            counter += 1
                        End While
                        ' Overwrite is off, so a file that appears after the existence check makes
                        ' File.Copy throw, and the error reaches Catch.
                        File.Copy(source, target, False)
                    Next
                End Using
            End If
        Catch ex As Exception
            If sender Is MenuOpenExternal Then
                VelratoFailureDiagnostics.Capture(ex, "FrmArchiveRecord.ExportClicked", "", Nothing)
                ' Only an open-externally failure offers a fallback. Every other failure goes to
                ' ShowError.
                createCopy = DevExpress.XtraEditors.XtraMessageBox.Show("تعذر فتح الملف خارجيًا. قد لا يوجد برنامج مرتبط بهذا النوع أو منع ويندوز تشغيله." & vbCrLf & "هل تريد حفظ نسخة لاختيار البرنامج المناسب؟", "فتح خارجي", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes
            Else
                ShowError(ex)
            End If
        Finally
            busy = False
            ApplyAvailability()
        End Try
        If createCopy Then
            ' The method is re-entered with MenuExport as the sender after busy is cleared, which
            ' the guard at the top requires. The selection is read again, so one item leads to the
            ' save-file dialog.
            ExportClicked(MenuExport, EventArgs.Empty)
        End If
    End Sub

    Private Async Function MaterializeAsync(entry As SilaArchiveEntry) As Task(Of String)
        ' Only one store read runs at a time, on a worker thread.
        Await previewGate.WaitAsync()
        Try
            ' Release sits in Finally so a failed read does not leave the gate held for later
            ' calls.
            Return Await Task.Run(Function() MaterializeOriginal(entry))
        Finally
            previewGate.Release()
        End Try
    End Function


    Private Async Sub DeleteClicked(sender As Object, e As EventArgs)
        If serviceReadOnly OrElse busy OrElse scanning Then Return
        Try
            EnsureContext(True)
            Dim deleteAll = sender Is MenuDeleteAll
            Dim selected = SelectedEntries().Where(Function(x) x IsNot Nothing).ToList()
            ' Entries with a positive IDNumber are stored records. The rest exist only in the
            ' local list.
            Dim targets = selected.Where(Function(x) x.IDNumber > 0).ToList()
            ' When nothing stored is selected, entries are just removed from the list. An entry
            ' with a nonzero AttemptedID stops the removal, because its earlier save result is not
            ' settled.
            If Not deleteAll AndAlso targets.Count = 0 Then
                For Each entry In selected
                    If entry.AttemptedID <> 0 Then Throw New InvalidOperationException("تحقق من نتيجة الحفظ السابقة قبل إزالة هذا الملف.")
                    entries.Remove(entry)
                Next
                ApplyFilter()
                ApplyAvailability()
                Return
            End If
            ' Delete-all is ignored while the service archive is enabled.
            If serviceArchiveEnabled AndAlso deleteAll Then Return
            ' Deletion is refused when the user row has ChDeleteHaraka equal to 0, or when UserNo
            ' is nonzero but no user row is loaded.
            If Not serviceArchiveEnabled AndAlso ((UserDr IsNot Nothing AndAlso CDec(OBJ.ToDec(UserDr("ChDeleteHaraka"), Nothing)) = 0) OrElse (MedicalClinicalSql.UserNo() <> 0 AndAlso UserDr Is Nothing)) Then
                Throw New UnauthorizedAccessException("ليس لديك صلاحية حذف الأرشيف.")
            End If
            Dim confirmation = If(deleteAll, "هل تريد حذف كامل الأرشيف الإلكتروني نهائيًا من " & TempLblTitel & " رقم " & TempDocumentID.ToString() & "؟", "هل تريد حذف الملفات المحددة؟")
            If XtraMessageBox.Show(confirmation, "تأكيد الحذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
            ' Only a selective delete asks for a reason. A blank reason cancels it.
            Dim reason = If(deleteAll, "", XtraInputBox.Show("سبب الحذف", "الأرشيف", ""))
            If Not deleteAll AndAlso String.IsNullOrWhiteSpace(reason) Then Return
            If deleteAll Then
                archiveStore.Delete(0, "", True)
            Else
                For Each entry In targets
                    If serviceArchiveEnabled Then
                        ' scopedService is replaced by the value DeleteAttachment returns. The
                        ' matching local rows are removed in reverse order so that RemoveAt does
                        ' not skip rows.
                        scopedService = MedicalServiceExecutionService.DeleteAttachment(scopedService, entry.IDNumber, reason, MedicalClinicalSql.UserNo())
                        For i = SavedServiceFiles.Rows.Count - 1 To 0 Step -1
                            If CLng(SavedServiceFiles.Rows(i)("IDNumber")) = entry.IDNumber Then SavedServiceFiles.Rows.RemoveAt(i)
                        Next
                    Else
                        archiveStore.Delete(entry.IDNumber, reason, False)
                    End If
                Next
            End If
            ' The confirmation text is written to the history. The review and the archive are then
            ' rebuilt from the store.
            SetUserHistory(TempDocumentType, TempDocumentID, "حذف من الأرشيف", confirmation)
            Await PrepareReviewAsync()
            Await RefreshArchiveAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Async Sub CameraClicked(sender As Object, e As EventArgs) Handles BtnVelratoScanner.Click
        Try
            EnsureContext(True)
            Using scanner As New TaldeTra.FrmSilaScanner()
                scanner.ShowDialog(Me)
                ' A Nothing table means the scanner returned no result. Exit Sub still disposes
                ' the scanner form.
                If scanner.FilesPathDT Is Nothing Then Exit Sub
                ' The first column of each returned row is taken as a file path.
                Dim paths = scanner.FilesPathDT.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToString(row(0))).ToList()
                If paths.Count > 0 Then Await AddFilesAsync(paths, Nothing)
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
