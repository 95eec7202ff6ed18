' Shows the archive as a tree of folders and files, filters it by a search box, steps through the
' visible files and saves folder changes. UpdateGroupCounts rebuilds every node from entries,
' groupNames and groupParents. It records check, selection, focus and expansion state by entry or
' group name, so that state survives the rebuild. The groupNodes and fileNodes dictionaries map
' group names and entries to their current nodes, and the search, navigation and focus helpers
' depend on them. While updatingGroups is set, the check, selection and search handlers return
' early, so a rebuild does not run them partway through.
Imports System.ComponentModel
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The tree is rebuilt in a fixed order: the root node first, then the no-folder node as the
    ''' root's first child, then group nodes with parents placed before children, then file nodes.
    ''' </summary>
    Private Sub UpdateGroupCounts()
        If GroupList Is Nothing OrElse updatingGroups OrElse disposedArchive Then Return
        updatingGroups = True
        GroupList.BeginUpdate()
        Try
            ' State is copied before the clear, because the old nodes are thrown away. It is keyed
            ' by entry objects and group names, which still exist after the rebuild.
            Dim focusedEntry = TryCast(If(GroupList.FocusedNode Is Nothing, Nothing, GroupList.FocusedNode.Tag), SilaArchiveEntry)
            Dim checkedEntries = fileNodes.Where(Function(x) x.Value.Checked).Select(Function(x) x.Key).ToList()
            Dim selectedEntries = GroupList.Selection.Cast(Of TreeListNode)().Select(Function(x) TryCast(x.Tag, SilaArchiveEntry)).Where(Function(x) x IsNot Nothing).ToList()
            Dim expandedGroups = groupNodes.Where(Function(x) x.Value.Expanded).Select(Function(x) x.Key).ToList()
            GroupList.Nodes.Clear()
            groupNodes.Clear()
            fileNodes.Clear()
            archiveNode = GroupList.AppendNode(New Object() {"الأرشيف  (" & entries.Count.ToString() & ")"}, Nothing)
            archiveNode.SelectImageIndex = 0
            Dim defaultNode = GroupList.AppendNode(New Object() {("بدون مجلد  (" & entries.AsEnumerable().Count(Function(x) VelratoArchiveGroups.Normalize(x.FileGroup) = "").ToString() & ")")}, archiveNode)
            defaultNode.Tag = ""
            defaultNode.SelectImageIndex = 0
            Dim names = groupNames.Union(entries.Select(Function(x) VelratoArchiveGroups.Normalize(x.FileGroup)).Where(Function(x) x.Length > 0)).ToList()
            For Each name As String In names
                ' Each top-level call gets a new visiting set, so cycle detection only covers the
                ' parent chain being built.
                AppendGroupNode(name, names, New HashSet(Of String)())
            Next
            ' Entries with IDNumber 0 come first because their sort key is 0. Within each band,
            ' entries are ordered by newest SavedAt, then by highest IDNumber.
            For Each entry In entries.OrderBy(Function(x) If(x.IDNumber <> 0, 1, 0)).ThenByDescending(Function(x) x.SavedAt).ThenByDescending(Function(x) x.IDNumber)
                Dim parent = If(VelratoArchiveGroups.Normalize(entry.FileGroup) = "", defaultNode, groupNodes(VelratoArchiveGroups.Normalize(entry.FileGroup)))
                Dim text = entry.FileName & Environment.NewLine &
                    entry.Status & "  •  " &
                    If(entry.SavedAt <> Nothing, entry.SavedAt.ToString("yyyy/MM/dd") & "  •  ", "") &
                    entry.FileType
                Dim node = GroupList.AppendNode(New Object() {text}, parent)
                node.Tag = entry
                ' File nodes show their type icon through StateImageIndex below.
                node.ImageIndex = -1
                node.SelectImageIndex = -1
                ' Each distinct FileType adds one icon, and its index is the image count before
                ' the add. For example, with 3 images already present, the first "pdf" entry gets
                ' index 3 and later pdf entries reuse it. A null type shares the "" slot.
                Dim typeKey As String = If(entry.FileType, "")
                If Not fileIconIndexes.ContainsKey(typeKey) Then
                    fileIconIndexes.Add(typeKey, GroupFileIcons.Images.Count)
                    GroupFileIcons.Images.Add(TypeIcon(typeKey))
                End If
                node.StateImageIndex = fileIconIndexes(typeKey)
                node.Checked = checkedEntries.Contains(entry)
                fileNodes.Add(entry, node)
            Next
            archiveNode.Expanded = True
            defaultNode.Expanded = False
            For Each e In groupNodes
                ' Groups open again only once groupsReady is true. Before that, every group node
                ' starts collapsed.
                e.Value.Expanded = groupsReady AndAlso expandedGroups.Contains(e.Key)
            Next
            ' An unset selection goes to the root and "" goes to the no-folder node. A group name
            ' that no longer exists, for example after a rename or delete, falls back to the root.
            Dim target = If(selectedGroup Is Nothing, archiveNode, If(selectedGroup = "", defaultNode, If(groupNodes.ContainsKey(selectedGroup), groupNodes(selectedGroup), archiveNode)))
            ' A previously focused file takes priority over the selected group.
            GroupList.FocusedNode = If(focusedEntry IsNot Nothing AndAlso fileNodes.ContainsKey(focusedEntry), fileNodes(focusedEntry), target)
            CType(GroupList.Selection, TreeListMultiSelection).Clear()
            For Each item In selectedEntries
                If fileNodes.ContainsKey(item) Then CType(GroupList.Selection, TreeListMultiSelection).Add(fileNodes(item))
            Next
            BtnGroupNew.Enabled = groupsReady AndAlso CanWrite() AndAlso Not busy AndAlso Not scanning
            GroupNameInput.Enabled = BtnGroupNew.Enabled
            ' Child, rename and delete need a real group, so they are off when selectedGroup is
            ' Nothing or the no-folder node's "".
            BtnGroupChild.Enabled = BtnGroupNew.Enabled AndAlso Not String.IsNullOrEmpty(selectedGroup)
            BtnGroupRename.Enabled = BtnGroupChild.Enabled
            BtnGroupDelete.Enabled = BtnGroupChild.Enabled
            ' New nodes are all visible, so the current search filter has to be applied again.
            ApplyTreeSearch()
            UpdateTreeSelectionSummary()
        Finally
            GroupList.EndUpdate()
            updatingGroups = False
        End Try
        ' This runs after EndUpdate and after the flag is cleared, so the grid reads the finished
        ' tree.
        If FolderGrid IsNot Nothing AndAlso FolderGrid.Visible Then ShowArchiveFolder(selectedGroup, False)
    End Sub
    Private Sub TreeNodeHeight(sender As Object, e As CalcNodeHeightEventArgs) Handles GroupList.CalcNodeHeight
        ' File rows get a taller card height than folder rows.
        e.NodeHeight = Math.Max(e.NodeHeight, GroupList.RowHeight + If(TypeOf e.Node.Tag Is SilaArchiveEntry, 12, 0))
    End Sub
    Private Sub TreeNodeStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs) Handles GroupList.NodeCellStyle
        ' Folder rows are shown in bold.
        If Not TypeOf e.Node.Tag Is SilaArchiveEntry Then e.Appearance.FontStyleDelta = Drawing.FontStyle.Bold
    End Sub
    Private Sub TreeChecked(sender As Object, e As NodeEventArgs) Handles GroupList.AfterCheckNode
        If updatingGroups Then Return
        UpdateTreeSelectionSummary()
    End Sub
    Private Sub TreeSelectionChanged(sender As Object, e As EventArgs) Handles GroupList.SelectionChanged
        If updatingGroups Then Return
        UpdateTreeSelectionSummary()
    End Sub
    Private Sub UpdateTreeSelectionSummary()
        Dim count As Integer = SelectedEntries().Count
        GroupPanel.Text = "المجلدات والملفات" & If(count > 0, "  —  " & count.ToString() & " محدد", "")
    End Sub
    ''' <summary>
    ''' Visibility is reset first, so nodes hidden by an earlier query come back before the new
    ''' filter runs.
    ''' </summary>
    Private Sub ApplyTreeSearch()
        Dim query = GroupSearch.Text.Trim()
        If archiveNode Is Nothing Then Return
        archiveNode.Nodes(0).Visible = True
        For Each node In groupNodes.Values
            node.Visible = True
        Next
        For Each item In fileNodes
            Dim entry = item.Key
            ' A file matches if the query appears anywhere in its name, group, type or status,
            ' ignoring case. An empty query shows every file.
            item.Value.Visible = query.Length = 0 OrElse (entry.FileName & " " & entry.FileGroup & " " & entry.FileType & " " & entry.Status).IndexOf(query, StringComparison.CurrentCultureIgnoreCase) >= 0
        Next
        If query.Length > 0 Then
            For Each node In groupNodes.Values
                ' All groups are expanded so matches are not hidden inside collapsed folders.
                ' SearchTree saves and restores the earlier expansion.
                node.Expanded = True
            Next
            FilterFolderNodes(archiveNode, query)
        End If
    End Sub
    ''' <summary>
    ''' Returns whether anything in the subtree matches. File nodes report the visibility set by
    ''' ApplyTreeSearch. A folder also counts as a match when its full group name contains the
    ''' query, so it stays shown even if none of its files match. Every child is visited, so every
    ''' descendant gets its visibility set.
    ''' </summary>
    Private Function FilterFolderNodes(node As TreeListNode, query As String) As Boolean
        If TypeOf node.Tag Is SilaArchiveEntry Then Return node.Visible
        Dim match As Boolean = Convert.ToString(node.Tag).IndexOf(query, StringComparison.CurrentCultureIgnoreCase) >= 0
        For Each child As TreeListNode In node.Nodes
            If FilterFolderNodes(child, query) Then match = True
        Next
        ' The root always stays visible, even when nothing matches.
        node.Visible = node Is archiveNode OrElse match
        Return match
    End Function
    Private Sub SearchTree(sender As Object, e As EventArgs) Handles GroupSearch.EditValueChanged
        If updatingGroups Then Return
        ' Expansion is recorded only when the first character is typed, so later keystrokes do not
        ' overwrite it with the search's forced expansion.
        If GroupSearch.Text.Length > 0 AndAlso searchCollapsed Is Nothing Then
            searchCollapsed = groupNodes.ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value.Expanded)
        End If
        ApplyTreeSearch()
        If GroupSearch.Text.Length = 0 AndAlso searchCollapsed IsNot Nothing Then
            For Each pair In groupNodes
                If searchCollapsed.ContainsKey(pair.Key) Then pair.Value.Expanded = searchCollapsed(pair.Key)
            Next
            searchCollapsed = Nothing
        End If
        If FolderGrid.Visible Then ShowArchiveFolder(browseFolder, False)
    End Sub
    Private Sub FocusArchiveEntry(entry As SilaArchiveEntry)
        If entry IsNot Nothing AndAlso fileNodes.ContainsKey(entry) Then
            ' A file hidden by the search cannot be focused in view, so the search text is cleared
            ' first.
            If Not fileNodes(entry).Visible Then GroupSearch.Text = ""
            GroupList.FocusedNode = fileNodes(entry)
            GroupList.MakeNodeVisible(fileNodes(entry))
        End If
    End Sub
    Private Sub NavigateTreeFile(delta As Integer)
        Dim files As New List(Of SilaArchiveEntry)
        CollectTreeFiles(archiveNode, files)
        If files.Count = 0 Then Return
        ' If the current entry is not among the visible files, the first file is chosen and delta
        ' is ignored. Otherwise the index moves by delta and is clamped. For example, with 5 files
        ' at index 4 and delta +1, the index becomes 5, which clamps to 4.
        Dim current = files.IndexOf(currentEntry)
        If current < 0 Then current = 0 Else current += delta
        FocusArchiveEntry(files(Math.Max(0, Math.Min(files.Count - 1, current))))
    End Sub
    Private Sub CollectTreeFiles(node As TreeListNode, result As List(Of SilaArchiveEntry))
        ' Hidden nodes and their subtrees are skipped. The depth-first order matches the order the
        ' rows are displayed in.
        If node Is Nothing OrElse Not node.Visible Then Return
        Dim entry = TryCast(node.Tag, SilaArchiveEntry)
        If entry IsNot Nothing Then result.Add(entry)
        For Each child As TreeListNode In node.Nodes
            CollectTreeFiles(child, result)
        Next
    End Sub
    ''' <summary>
    ''' The parent node is created first, so the child can attach to it. The visiting set stops
    ''' cycles in groupParents. A parent that is unknown or already in the current chain leaves the
    ''' group under the root.
    ''' </summary>
    Private Sub AppendGroupNode(name As String, allNames As IList(Of String), visiting As HashSet(Of String))
        If groupNodes.ContainsKey(name) OrElse Not visiting.Add(name) Then Return
        Dim parent As String = Nothing
        groupParents.TryGetValue(name, parent)
        Dim parentNode = archiveNode
        If Not String.IsNullOrEmpty(parent) AndAlso allNames.Contains(parent) AndAlso Not visiting.Contains(parent) Then
            AppendGroupNode(parent, allNames, visiting)
            groupNodes.TryGetValue(parent, parentNode)
        End If
        ' The parent prefix is stripped for display. For example, "A / B" under parent "A" shows
        ' as "B", and the +3 skips the " / " separator.
        Dim shortName = If(Not String.IsNullOrEmpty(parent) AndAlso name.StartsWith(parent & " / ", StringComparison.Ordinal), name.Substring(parent.Length + 3), name)
        ' The count covers only entries filed directly in this group, not entries in its
        ' subgroups.
        Dim node = GroupList.AppendNode(New Object() {shortName & "  (" & entries.AsEnumerable().Count(Function(x) VelratoArchiveGroups.Normalize(x.FileGroup) = name).ToString() & ")"}, parentNode)
        node.Tag = name
        node.SelectImageIndex = 0
        node.StateImageIndex = -1
        groupNodes.Add(name, node)
        visiting.Remove(name)
    End Sub

    ''' <summary>
    ''' Collects the group and all of its descendants breadth-first from the child-to-parent map.
    ''' For example, with parents {B: A, C: B}, "A" gives [A, B, C]. The Contains check keeps a
    ''' cycle from looping forever.
    ''' </summary>
    Private Function GroupBranch(name As String) As List(Of String)
        Dim result As New List(Of String) From {name}
        Dim index As Integer = 0
        Do While index < result.Count
            result.AddRange(groupParents.Where(Function(x) x.Value = result(index) AndAlso Not result.Contains(x.Key)).Select(Function(x) x.Key).ToList())
            index += 1
        Loop
        Return result
    End Function
    Private Sub PersistGroupChange(action As String, name As String, replacement As String, chosen As IList(Of SilaArchiveEntry))
        If serviceArchiveEnabled Then
            MedicalServiceExecutionService.ChangeArchiveGroup(scopedService, MedicalClinicalSql.UserNo(), action, name, replacement, chosen)
        Else
            archiveStore.ChangeGroup(action, name, replacement, chosen)
        End If
    End Sub
    Private Sub GroupKeys(sender As Object, e As KeyEventArgs) Handles GroupNameInput.KeyDown, GroupList.KeyDown
        ' Enter in the name box creates a top-level group when no real group is selected, and
        ' otherwise creates a child group. SuppressKeyPress stops the key from reaching the
        ' editor.
        If e.KeyCode = Keys.Enter AndAlso sender Is GroupNameInput Then
            e.Handled = True
            e.SuppressKeyPress = True
            EditGroup(If(String.IsNullOrEmpty(selectedGroup), BtnGroupNew, BtnGroupChild), EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F2 AndAlso sender Is GroupList AndAlso BtnGroupRename.Enabled Then
            e.Handled = True
            e.SuppressKeyPress = True
            EditGroup(BtnGroupRename, EventArgs.Empty)
        End If
    End Sub
End Class
