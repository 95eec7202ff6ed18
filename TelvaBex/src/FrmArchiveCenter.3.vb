' Builds and lazily fills the archive navigation tree. ReloadTreeAsync rebuilds the top levels
' from store data: a catch-all node, general folders nested by parent, and one node per source. It
' keeps the focus and the expanded nodes across the rebuild by matching FilterKey values. Source
' nodes get a placeholder child, and expanding a node that holds only that placeholder makes
' PopulateBranchAsync load its children in pages of 100. The shared binding flag marks
' programmatic tree changes so the expand handler ignores them, and branchLoading stops two loads
' of the same node running at once.
Imports System.Threading.Tasks
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmArchiveCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function ReloadTreeAsync() As Task
        Dim sources = Await Task.Run(Function() store.ReadBranches())
        Dim folders = Await Task.Run(Function() store.ReadFolders())
        ' The form may have closed while the two background reads were running, so nothing is
        ' touched after that.
        If closed Then Return
        binding = True
        ' Nodes are rebuilt as new objects, so expansion and focus are remembered by filter key
        ' rather than by node reference.
        Dim expandedKeys = NavigationTree.GetNodeList().Where(Function(n) n.Expanded).Select(Function(n) FilterKey(TryCast(n.Tag, VelratoArchiveSearchRequest))).ToHashSet()
        Dim currentKey = FilterKey(currentFilter)

        NavigationTree.BeginUnboundLoad()
        Try
            NavigationTree.Nodes.Clear()
            Dim allNode = NavigationTree.AppendNode(New Object() {"كل الملفات"}, Nothing)
            allNode.Tag = New VelratoArchiveSearchRequest()
            allNode.StateImageIndex = 0

            Dim generalNode = NavigationTree.AppendNode(New Object() {"المجلدات العامة"}, Nothing)
            generalNode.Tag = New VelratoArchiveSearchRequest() With {.Source = "general"}
            generalNode.StateImageIndex = 1
            Dim folderNodes As New Dictionary(Of Long, TreeListNode)()
            For Each row As DataRow In folders.Rows
                Dim folderNode = NavigationTree.AppendNode(New Object() {CStr(row("Name"))}, generalNode)
                folderNode.Tag = New VelratoArchiveSearchRequest() With {.Source = "general", .FolderID = CLng(row("FolderID"))}
                folderNode.StateImageIndex = 1
                folderNodes(CLng(row("FolderID"))) = folderNode
            Next
            ' A second pass is needed because a child row can come before its parent row. Folders
            ' whose parent is missing or null stay directly under the general node.
            For Each row As DataRow In folders.Rows
                If row.IsNull("ParentID") OrElse Not folderNodes.ContainsKey(CLng(row("ParentID"))) Then Continue For
                NavigationTree.MoveNode(folderNodes(CLng(row("FolderID"))), folderNodes(CLng(row("ParentID"))))
            Next
            For Each row As DataRow In sources.Rows
                Dim sourceNode = NavigationTree.AppendNode(New Object() {CStr(row("SourceName"))}, Nothing)
                sourceNode.Tag = New VelratoArchiveSearchRequest() With {.Source = CStr(row("SourceKey"))}
                sourceNode.StateImageIndex = 2
                AddBranchPlaceholder(sourceNode)
            Next
            generalNode.Expanded = folders.Rows.Count > 0
            ' If no rebuilt node has the previous filter's key, focus falls back to the catch-all
            ' node.
            NavigationTree.FocusedNode = NavigationTree.GetNodeList().FirstOrDefault(Function(n) FilterKey(TryCast(n.Tag, VelratoArchiveSearchRequest)) = currentKey)
            If NavigationTree.FocusedNode Is Nothing Then NavigationTree.FocusedNode = allNode
        Finally
            NavigationTree.EndUnboundLoad()
            binding = False
        End Try

        ' Re-expanding happens after binding is cleared, so AfterExpand fires and reloads any
        ' placeholder branches. The list is copied first because those loads add nodes.
        For Each node In NavigationTree.GetNodeList().ToArray()
            If expandedKeys.Contains(FilterKey(TryCast(node.Tag, VelratoArchiveSearchRequest))) Then node.Expanded = True
        Next
        ' A selected folder needs the Manage right on that folder; without a folder, the button
        ' depends on permission to create a root folder.
        NewFolder.Visible = If(currentFilter.FolderID > 0, store.HasFolderRight(currentFilter.FolderID, SilaArchiveFolderRights.Manage), store.CanCreateRoot())
    End Function

    Private Async Sub BranchExpanded(ByVal sender As Object, ByVal e As NodeEventArgs) Handles NavigationTree.AfterExpand
        ' A node is loaded only while its sole child is the "pending" placeholder, so later
        ' collapses and expands keep the children already loaded.
        If binding OrElse closed OrElse e.Node.Nodes.Count <> 1 OrElse Not Object.Equals(e.Node.Nodes(0).Tag, "pending") Then Return
        Await PopulateBranchAsync(e.Node, 0)
    End Sub

    Private Async Function PopulateBranchAsync(ByVal parent As TreeListNode, ByVal page As Integer) As Task
        ' Add returns False when this node is already loading, so a second request for it is
        ' dropped.
        If Not branchLoading.Add(parent) Then Return
        Dim parentFilter = TryCast(parent.Tag, VelratoArchiveSearchRequest)
        If parentFilter Is Nothing OrElse parentFilter.Source = "general" Then branchLoading.Remove(parent) : Return
        Try
            Dim filter As New VelratoArchiveSearchRequest() With {.Source = parentFilter.Source, .SheetID = parentFilter.SheetID, .DocumentID = parentFilter.DocumentID, .Page = page}
            Dim rows = Await Task.Run(Function() store.ReadBranches(filter))
            ' The parent node can vanish if ReloadTreeAsync rebuilt the tree during the read. The
            ' Finally block still releases its loading entry.
            If closed OrElse Not NavigationTree.GetNodeList().Contains(parent) Then Return
            binding = True
            NavigationTree.BeginUnboundLoad()
            Try
                ' Page 0 removes the placeholder and any old children. Later pages append, after
                ' deleting the previous "more" node.
                If page = 0 Then parent.Nodes.Clear()

                For Each old In parent.Nodes.Cast(Of TreeListNode)().Where(Function(n) TypeOf n.Tag Is ArchiveBranchPage).ToArray()
                    NavigationTree.DeleteNode(old)
                Next
                ' Getting more than 100 rows means another page exists. For example, 101 rows on
                ' page 0 add 100 nodes plus a node tagged with Page 1.
                For Each row As DataRow In rows.AsEnumerable().Take(100)
                    Dim childFilter As New VelratoArchiveSearchRequest() With {.Source = parentFilter.Source, .SheetID = CLng(row("DocumentType")), .DocumentID = CLng(row("DocumentID"))}
                    Dim title = CStr(row("SheetName"))
                    If parentFilter.SheetID > 0 Then
                        title = If(String.IsNullOrWhiteSpace(CStr(row("RecordTitle"))), "السجل " & childFilter.DocumentID.ToString(), CStr(row("RecordTitle")))
                    End If
                    ' Children of a node with a DocumentID are groups; rows with an empty group
                    ' name are skipped, and these nodes get no placeholder, so they end the
                    ' branch.
                    If parentFilter.DocumentID > 0 Then
                        childFilter.GroupName = CStr(row("GroupName"))
                        If childFilter.GroupName.Length = 0 Then Continue For
                        title = childFilter.GroupName
                    End If
                    If title.Length = 0 Then title = CStr(row("SourceName"))
                    Dim node = NavigationTree.AppendNode(New Object() {title}, parent)
                    node.Tag = childFilter
                    node.StateImageIndex = If(parentFilter.SheetID > 0, 3, 2)
                    If parentFilter.DocumentID = 0 Then AddBranchPlaceholder(node)
                Next
                If rows.Rows.Count > 100 Then NavigationTree.AppendNode(New Object() {"عرض المزيد…"}, parent).Tag = New ArchiveBranchPage() With {.Page = page + 1}
            Finally
                NavigationTree.EndUnboundLoad()
                binding = False
            End Try
        Catch ex As Exception
            ErrorMessage(ex)
        Finally
            branchLoading.Remove(parent)
        End Try
    End Function

End Class
