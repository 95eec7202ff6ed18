' Browses and restores archive revisions for the current entry, loads the folder group list, and
' reacts to focus changes in the group tree. Revision rows are read from reviewStore off the UI
' thread. A chosen revision is then either remembered in selectedRevisions and previewed, or
' turned into a pending restore that is stored in pendingRevisions and committed. Group loading
' first registers groups already used by entries, then rebuilds groupParents and groupNames and
' sets groupsReady. On any failure it falls back to names taken from entries alone.
Imports System.IO
Imports System.Globalization

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub ShowArchiveVersions(sender As Object, e As EventArgs) Handles WorkspaceVersions.Click
        If Not reviewReady OrElse busy OrElse currentEntry Is Nothing OrElse currentEntry.IDNumber <= 0 Then Return
        ' Captures the entry so the work after each await stays on it even if currentEntry changes
        ' meanwhile.
        Dim entry = currentEntry
        Try
            Dim revisions = Await Task.Run(Function() reviewStore.ReadRevisions(entry.IDNumber))
            ' The first row's RevisionID becomes the parent of any restore; with no rows the
            ' parent is Guid.Empty.
            Dim originalRevision = If(revisions.Rows.Count = 0, Guid.Empty, CType(revisions.Rows(0)("RevisionID"), Guid))
            ' The dialog receives a copy of the table and a resolver callback that passes an empty
            ' recipe.
            Using dialog As New FrmArchiveVersions(revisions.Copy(), Function(revisionID) ResolveRevision(entry, revisionID, revisions, ""))
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                If dialog.RestoreSelected Then
                    Dim recipe As String = ""
                    Dim restoredPath = ResolveRevision(entry, dialog.SelectedRevision, revisions, recipe)
                    ' Guid.Empty labels the original; otherwise the matching row's VersionNumber
                    ' is used, and First throws if no row matches, which the Catch reports.
                    Dim label = If(dialog.SelectedRevision = Guid.Empty, "الأصل", "إصدار " & revisions.AsEnumerable().First(Function(row) CType(row("RevisionID"), Guid) = dialog.SelectedRevision)("VersionNumber").ToString())
                    Dim pending As New PendingArchiveRevision With {.Entry = entry, .Parent = originalRevision, .Path = restoredPath, .Name = Path.GetFileName(restoredPath), .Recipe = recipe, .Description = "استعادة " & label}
                    ' Stored before committing, replacing any earlier pending revision for the
                    ' same ID.
                    pendingRevisions(entry.IDNumber) = pending
                    Await CommitRevisionAsync(pending)
                Else
                    ' OK without restore only records which revision to show, then previews it.
                    selectedRevisions(entry.IDNumber) = dialog.SelectedRevision
                    Await PreviewAsync(entry)
                End If
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Async Function LoadGroupsAsync() As Task
        Try
            Dim groups = Await Task.Run(Function() GetGroupInfoTable())
            groupNames = groups.AsEnumerable().Select(Function(row) row("Name").ToString().Trim()).ToList()
            ' Names from entries are normalized, kept only if valid, and deduplicated before
            ' registration and merging.
            Dim existingFiles = entries.Select(Function(entry_) VelratoArchiveGroups.Normalize(entry_.FileGroup)).Where(Function(name) VelratoArchiveGroups.IsNameValid(name)).Distinct().ToList()
            If CanWrite() Then
                For Each current In existingFiles
                    Dim name = current
                    ' Skips names longer than 255 characters, names with surrounding spaces, and
                    ' three reserved labels.
                    If name.Length > 255 OrElse name <> name.Trim() OrElse {"*", "كل الملفات", "بدون مجموعة"}.Contains(name) Then
                        Continue For
                    End If
                    Dim failed As Boolean
                    Try
                        Await Task.Run(Sub() archiveStore.ChangeGroup("Create", "", name, Nothing))
                    Catch ex As Exception
                        failed = True
                    End Try
                    ' A failed Create is tolerated if the group already exists; only a name still
                    ' absent after rereading aborts the load.
                    If failed Then
                        Dim existingGroups = Await Task.Run(Function() GetGroupInfoTable())
                        If Not existingGroups.AsEnumerable().Any(Function(row) row("Name").ToString().Trim() = name) Then
                            Throw New InvalidOperationException("تعذر تسجيل المجموعة القديمة: " & name)
                        End If
                    End If
                Next
            End If
            groups = Await Task.Run(Function() GetGroupInfoTable())
            ' ToDictionary throws on duplicate trimmed names, which sends the load to the fallback
            ' branch.
            groupParents = groups.AsEnumerable().ToDictionary(Function(row) row("Name").ToString().Trim(), Function(row) row("Parent").ToString().Trim(), StringComparer.Ordinal)
            ' Union keeps names used only by entries; sorting uses the ar-LY culture and is
            ' case-sensitive.
            groupNames = groupParents.Keys.Union(existingFiles).OrderBy(Function(name) name, StringComparer.Create(CultureInfo.GetCultureInfo("ar-LY"), False)).ToList()
            groupsReady = True
        Catch ex As Exception
            groupsReady = False
            groupNames = entries.Select(Function(entry_) VelratoArchiveGroups.Normalize(entry_.FileGroup)).Where(Function(name) VelratoArchiveGroups.IsNameValid(name)).Distinct().ToList()
            ArchiveStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmScanner.LoadGroupsAsync", "تعذر تجهيز إدارة المجلدات: " & ex.Message)
        End Try
        ' Clears the selection only when the group is neither listed nor used by any entry.
        If Not String.IsNullOrEmpty(selectedGroup) AndAlso Not groupNames.Contains(selectedGroup) AndAlso Not entries.Any(Function(item) VelratoArchiveGroups.Normalize(item.FileGroup) = selectedGroup) Then selectedGroup = Nothing
        UpdateGroupCounts()
    End Function

    Private Async Sub GroupSelected(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles GroupList.FocusedNodeChanged
        If updatingGroups OrElse disposedArchive OrElse Disposing Then Return
        Dim entry = TryCast(e.Node?.Tag, SilaArchiveEntry)
        ' A node tag is either an entry, whose group is taken, or a group name string; anything
        ' else gives Nothing.
        selectedGroup = If(entry IsNot Nothing, VelratoArchiveGroups.Normalize(entry.FileGroup), TryCast(e.Node?.Tag, String))
        ' Child, rename and delete follow the New button and also need a selected group.
        BtnGroupChild.Enabled = BtnGroupNew.Enabled AndAlso Not String.IsNullOrEmpty(selectedGroup)
        BtnGroupRename.Enabled = BtnGroupChild.Enabled
        BtnGroupDelete.Enabled = BtnGroupChild.Enabled
        UpdateTreeSelectionSummary()
        Await PreviewAsync(entry)
    End Sub
End Class
