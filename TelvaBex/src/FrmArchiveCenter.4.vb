' Runs paged file searches and single-file previews for the archive form, using counters so only
' the latest request may update the grid or viewer. The tree, search box, paging and refresh
' handlers each reset or step currentPage and then call SearchAsync. SearchAsync builds a request
' from the focused filter and the editors, runs store.Search off the UI thread, rebinds the rows
' and reselects files that were already selected. SelectPreviewAsync previews one selected file
' and skips the reload when that file is already shown. While binding is True, the tree and
' preview handlers do nothing.
Partial Public Class FrmArchiveCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function SearchAsync() As Task
        If store Is Nothing OrElse closed Then Return
        generation += 1
        Dim requestId = generation
        Dim request As New VelratoArchiveSearchRequest With {
            .Text = SearchBox.Text,
            .Source = currentFilter.Source,
            .SheetID = currentFilter.SheetID,
            .DocumentID = currentFilter.DocumentID,
            .FolderID = currentFilter.FolderID,
            .GroupName = currentFilter.GroupName,
            .Page = currentPage,
            .Extension = ExtensionFilter.Text.Trim(),
            .IncludeHistory = HistoryFilter.Checked
        }
        If FromFilter.EditValue IsNot Nothing Then request.FromDate = FromFilter.DateTime.Date
        If ToFilter.EditValue IsNot Nothing Then request.ToDate = ToFilter.DateTime.Date
        ' Identities are captured before searching so the same files can be reselected if they
        ' come back on the new page.
        Dim heldIdentities = SelectedFiles().Select(Function(f) f.Identity).ToHashSet()
        StatusLabel.Text = "جارٍ البحث…"
        Try
            Dim page = Await Task.Run(Function() store.Search(request))
            If closed OrElse requestId <> generation Then Return
            ' binding stays True while rows are replaced so grid selection events are ignored, and
            ' only the newest request clears it in Finally.
            binding = True
            If Not ClearViewer() Then Return
            ContentSplit.Panel1Collapsed = Not previewWanted
            ReplaceSearchRows(page.Files)
            Dim view = DirectCast(FileGrid.MainView, DevExpress.XtraGrid.Views.Base.ColumnView)
            view.ClearSelection()
            ' Each row index is mapped to a grid row handle before it is selected.
            For index = 0 To rows.Count - 1
                If heldIdentities.Contains(rows(index).Identity) Then view.SelectRow(view.GetRowHandle(index))
            Next
            PreviousPage.Enabled = currentPage > 0
            ' Pages hold 50 files. With a Total of 120, page 1 gives 2*50 = 100 < 120, so Next
            ' stays on; page 2 gives 150, so Next turns off.
            NextPage.Enabled = (currentPage + 1L) * 50L < page.Total
            If page.Total = 0 Then StatusLabel.Text = If(request.Text.Trim().Length = 0, "لا نتائج. جرّب كلمة أخرى أو افتح «الفلاتر».", "لا نتائج لـ «" & request.Text.Trim() & "». جرّب كلمة أخرى أو افتح «الفلاتر».") Else StatusLabel.Text = page.Total.ToString("N0") & " ملف  •  صفحة " & (currentPage + 1).ToString() & (If(page.ContentSearchAvailable, "  •  بحث المحتوى للملفات المجهزة فقط", "  •  البحث بالبيانات؛ فهرس المحتوى غير مجهز"))
        Catch ex As Exception
            ' Errors from requests that a newer search has replaced are swallowed silently.
            If requestId = generation Then ErrorMessage(ex)
        Finally
            If requestId = generation Then binding = False
        End Try
    End Function

    Private Async Sub TreeSelected(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles NavigationTree.FocusedNodeChanged
        If binding Then Return
        ' A paging node loads more children under its parent and leaves the filter unchanged.
        Dim branch = TryCast(e.Node?.Tag, ArchiveBranchPage)
        If branch IsNot Nothing Then
            Await PopulateBranchAsync(e.Node.ParentNode, branch.Page)
            Return
        End If
        If e.Node IsNot Nothing AndAlso Equals(e.Node.Tag, "pending") Then Return
        ' A node without a request tag, or no node at all, falls back to an empty request, which
        ' means an unfiltered search.
        currentFilter = If(TryCast(e.Node?.Tag, VelratoArchiveSearchRequest), New VelratoArchiveSearchRequest())
        currentPage = 0
        FolderAccess.Available = currentFilter.FolderID > 0 AndAlso store.HasFolderRight(currentFilter.FolderID, SilaArchiveFolderRights.Manage)
        ' For a folder, NewFolder needs Manage rights on it; at root (FolderID 0) only
        ' CanCreateRoot decides.
        NewFolder.Visible = If(currentFilter.FolderID > 0, FolderAccess.Available, store.CanCreateRoot())
        Await SearchAsync()
        Await CheckAudioAvailabilityAsync()
    End Sub

    Private Async Sub SearchClicked(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SearchBox.ButtonClick
        ' Stopping searchDelay keeps a pending delayed search from firing after this immediate
        ' one.
        searchDelay.Stop()
        currentPage = 0
        Await SearchAsync()
    End Sub

    Private Async Sub SearchKeyDown(sender As Object, e As KeyEventArgs) Handles SearchBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            searchDelay.Stop()
            currentPage = 0
            Await SearchAsync()
        ElseIf e.KeyCode = Keys.Escape Then
            e.Handled = True
            SearchBox.Text = ""
            searchDelay.Stop()
            currentPage = 0
            Await SearchAsync()
        End If
    End Sub

    Private Async Sub PageChanged(sender As Object, e As EventArgs) Handles PreviousPage.Click, NextPage.Click, RefreshFiles.Click
        If sender Is RefreshFiles Then
            ' Refresh reloads the tree and then searches again at the current page.
            Await ReloadTreeAsync()
        Else
            currentPage += If(sender Is NextPage, 1, -1)
        End If
        Await SearchAsync()
    End Sub

    Private Async Function SelectPreviewAsync() As Task
        If binding OrElse closed OrElse store Is Nothing Then Return
        Await CheckAudioAvailabilityAsync()
        Dim selected = SelectedFiles()
        UpdateFileDetails(selected)
        If Not previewWanted Then Return
        ' With zero or several files selected, the viewer is cleared and a message is shown
        ' instead.
        If selected.Count <> 1 Then
            If Not ClearViewer() Then
                Return
            End If
            ShowEmptyPreview(If(selected.Count = 0, "اختر ملفًا لمعاينته هنا", selected.Count.ToString() & " ملفات محددة — الإجراءات أدناه تشملها كلها"))
            Return
        End If
        Dim file = selected(0)
        Dim requestGeneration = generation
        If previewIdentity = file.Identity Then Return
        previewGeneration += 1
        Dim previewToken = previewGeneration
        Try
            ShowEmptyPreview("جارٍ فتح المعاينة…")
            ' Materialize is passed as a function, so the file is fetched only when the viewer
            ' asks for it.
            Await Preview.ShowAsync(New SilaArchivePreviewRequest With {.FileName = file.FileName, .Caption = If(file.RevisionID <> Guid.Empty, "إصدار " & file.VersionNumber.ToString(), ""), .Materialize = Function() store.Materialize(file, staging)})
            If closed OrElse generation <> requestGeneration OrElse previewToken <> previewGeneration Then Return
            ContentSplit.Panel1Collapsed = False
            previewIdentity = file.Identity
        Catch ex As Exception
            If Not closed Then
                ShowEmptyPreview("تعذر عرض هذا الملف هنا — اضغط «فتح» لعرضه ببرنامجه.")
                ' On failure the user gets an "open externally" hint plus a diagnostic status
                ' message.
                StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmArchiveCenter.SelectPreviewAsync", ex.Message)
            End If
        End Try
    End Function

End Class
