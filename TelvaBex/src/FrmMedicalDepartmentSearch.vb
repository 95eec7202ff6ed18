' Lets the user pick one department from a caller-supplied table, shown as a two-level tree of
' types and their departments and filtered by a search box. Prepare must run first: it copies the
' table, clears any earlier choice and builds the tree, with a flag that stops the search handler
' from rebuilding a second time. Each rebuild and each focus change decides whether the select
' button is enabled. Accepting a leaf copies its row into the fields behind the three public
' properties and sets DialogResult to OK, and any other close clears them and gives Cancel.
Imports System
Imports System.Data
Imports System.Globalization
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Public Class FrmMedicalDepartmentSearch
    ''' <summary>
    ''' Private copy owned by the form, replaced in Prepare and disposed when the form is disposed.
    ''' </summary>
    Private authorized As DataTable
    ''' <summary>
    ''' True while Prepare clears the search box, so SearchChanged skips its rebuild and Prepare
    ''' then rebuilds once itself.
    ''' </summary>
    Private preparing As Boolean
    Private selectedClinic As Long
    Private selectedName As String = String.Empty
    Private selectedType As Long

    ''' <summary>
    ''' Zero until a leaf is accepted, and reset to zero when the dialog closes without OK.
    ''' </summary>
    Public ReadOnly Property EiadaNo As Long
        Get
            Return selectedClinic
        End Get
    End Property

    Public ReadOnly Property EiadaName As String
        Get
            Return selectedName
        End Get
    End Property

    Public ReadOnly Property EiadaTypeNo As Long
        Get
            Return selectedType
        End Get
    End Property

    Private Function Caption(key As String) As String
        ' Builds a new resource manager on each call and returns the string stored under the key
        ' in this form's resources.
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmMedicalDepartmentSearch))
        Return resources.GetString(key)
    End Function

    ''' <summary>
    ''' All four columns are checked before any state changes, so a rejected table leaves the
    ''' earlier tree and selection in place. If currentEiadaNo matches a shown department, that leaf
    ''' gets focus.
    ''' </summary>
    Public Sub Prepare(authorizedDepartments As DataTable, Optional currentEiadaNo As Long = 0)
        If authorizedDepartments Is Nothing Then Throw New ArgumentNullException(NameOf(authorizedDepartments))
        Dim requiredColumns = New String() {"EiadaNo", "EiadaName", "EiadaTypeNo", "EiadaTypeName"}
        For Each column In requiredColumns
            If Not authorizedDepartments.Columns.Contains(column) Then Throw New ArgumentException("Missing department column: " & column)
        Next

        preparing = True
        Try
            DepartmentTree.Nodes.Clear()
            If authorized IsNot Nothing Then authorized.Dispose()
            authorized = authorizedDepartments.Copy()
            selectedClinic = 0
            selectedName = String.Empty
            selectedType = 0
            ' Resetting these lets the same instance be prepared and shown again.
            DialogResult = DialogResult.None
            SearchText.Text = String.Empty
            RebuildTree(currentEiadaNo)
        Finally
            preparing = False
        End Try
    End Sub

    ''' <summary>
    ''' A null cell gives 0, which the tree treats as an invalid number or an unclassified type.
    ''' Other values go through Convert.ToInt64, which throws if they can't be converted.
    ''' </summary>
    Private Shared Function Number(row As DataRow, column As String) As Long
        If row.IsNull(column) Then Return 0
        Return Convert.ToInt64(row(column), CultureInfo.InvariantCulture)
    End Function

    Private Sub RebuildTree(Optional currentEiadaNo As Long = 0)
        Dim query = SearchText.Text.Trim()
        Dim groups As New Dictionary(Of String, TreeListNode)(StringComparer.Ordinal)
        Dim departments As New HashSet(Of Long)
        Dim focusNode As TreeListNode = Nothing
        DepartmentTree.BeginUnboundLoad()
        Try
            DepartmentTree.Nodes.Clear()
            If authorized IsNot Nothing Then
                ' Sorting by type name, then name, then number orders the groups and leaves
                ' alphabetically. When a number repeats, the first row in this order wins.
                For Each row As DataRow In authorized.Select(String.Empty, "EiadaTypeName ASC, EiadaName ASC, EiadaNo ASC")
                    Dim eiadaNo = Number(row, "EiadaNo")
                    ' HashSet.Add returns False for a number already seen, so duplicates and
                    ' non-positive numbers are both skipped.
                    If eiadaNo <= 0 OrElse Not departments.Add(eiadaNo) Then Continue For
                    Dim displayName = Convert.ToString(row("EiadaName"), CultureInfo.InvariantCulture).Trim()
                    If displayName.Length = 0 Then Continue For
                    Dim typeName = Convert.ToString(row("EiadaTypeName"), CultureInfo.InvariantCulture).Trim()
                    Dim typeNo = Number(row, "EiadaTypeNo")
                    ' A missing type number or a blank type name sends the row into one shared
                    ' group. That group has a fixed key that can never equal a numeric key.
                    Dim unclassified = typeNo <= 0 OrElse typeName.Length = 0
                    If unclassified Then typeName = Caption("Unclassified")
                    ' A row stays if the trimmed query occurs, ignoring case, in its name or its
                    ' type name. For example, "card" keeps "Cardiology", and a match on a type
                    ' name keeps every department of that type.
                    If query.Length > 0 AndAlso displayName.IndexOf(query, StringComparison.CurrentCultureIgnoreCase) < 0 AndAlso
                       typeName.IndexOf(query, StringComparison.CurrentCultureIgnoreCase) < 0 Then Continue For
                    ' Groups are keyed by type number, not name. Two types that share a name stay
                    ' separate, and one type number with differing names takes the first name in
                    ' sort order.
                    Dim groupKey = If(unclassified, "unclassified", typeNo.ToString(CultureInfo.InvariantCulture))
                    Dim parent As TreeListNode = Nothing
                    If Not groups.TryGetValue(groupKey, parent) Then
                        parent = DepartmentTree.AppendNode(New Object() {typeName}, Nothing)
                        parent.StateImageIndex = 0
                        groups.Add(groupKey, parent)
                    End If
                    Dim child = DepartmentTree.AppendNode(New Object() {displayName}, parent)
                    child.StateImageIndex = 1
                    ' The leaf's Tag points into the private copy. Group nodes get no Tag, and the
                    ' selection checks rely on that.
                    child.Tag = row
                    If eiadaNo = currentEiadaNo Then focusNode = child
                Next
            End If
        Finally
            DepartmentTree.EndUnboundLoad()
        End Try
        ' While filtering, every group is expanded so matches are visible. With no query, the tree
        ' starts collapsed.
        If query.Length > 0 Then DepartmentTree.ExpandAll() Else DepartmentTree.CollapseAll()
        If focusNode IsNot Nothing Then
            ' A focused leaf always sits under a group, so that group is expanded before focusing.
            focusNode.ParentNode.Expanded = True
            DepartmentTree.FocusedNode = focusNode
            DepartmentTree.MakeNodeVisible(focusNode)
        ElseIf DepartmentTree.Nodes.Count > 0 Then
            DepartmentTree.FocusedNode = DepartmentTree.Nodes(0)
        End If
        ' The group count is zero exactly when no leaf was added.
        StatusLabel.Text = If(groups.Count = 0, Caption("NoMatches"), String.Empty)
        UpdateSelection()
    End Sub

    Private Sub UpdateSelection()
        Dim selected = DepartmentTree.FocusedNode
        BtnSelect.Enabled = selected IsNot Nothing AndAlso Not selected.HasChildren AndAlso TypeOf selected.Tag Is DataRow
    End Sub

    Private Sub AcceptSelection()
        Dim selected = DepartmentTree.FocusedNode
        ' These checks are repeated here because Enter and double-click call this method without
        ' going through the button state.
        If selected Is Nothing OrElse selected.HasChildren Then Exit Sub
        Dim row = TryCast(selected.Tag, DataRow)
        If row Is Nothing OrElse Number(row, "EiadaNo") <= 0 Then Exit Sub
        selectedClinic = Number(row, "EiadaNo")
        ' The name is taken untrimmed from the row, unlike the text shown in the tree.
        selectedName = Convert.ToString(row("EiadaName"), CultureInfo.InvariantCulture)
        selectedType = Number(row, "EiadaTypeNo")
        DialogResult = DialogResult.OK
    End Sub

    Private Sub SelectClicked(sender As Object, e As EventArgs) Handles BtnSelect.Click
        AcceptSelection()
    End Sub

    Private Sub TreeKeyDown(sender As Object, e As KeyEventArgs) Handles DepartmentTree.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            Dim selected = DepartmentTree.FocusedNode
            ' Enter on a group expands it, and on anything else it tries to accept.
            If selected IsNot Nothing AndAlso selected.HasChildren Then selected.Expanded = True Else AcceptSelection()
        End If
    End Sub

    Private Sub TreeDoubleClick(sender As Object, e As MouseEventArgs) Handles DepartmentTree.MouseDoubleClick
        Dim hit = DepartmentTree.CalcHitInfo(e.Location)
        ' The double-click is ignored unless it lands on a node with one of the two accepted hit
        ' types.
        If hit.Node Is Nothing OrElse (hit.HitInfoType <> CType(12, HitInfoType) AndAlso hit.HitInfoType <> CType(9, HitInfoType)) Then Exit Sub
        DepartmentTree.FocusedNode = hit.Node
        AcceptSelection()
    End Sub

    Private Sub TreeFocusChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles DepartmentTree.FocusedNodeChanged
        UpdateSelection()
    End Sub

    Private Sub SearchChanged(sender As Object, e As EventArgs) Handles SearchText.EditValueChanged
        If Not preparing Then RebuildTree()
    End Sub

    Private Sub SearchKeyDown(sender As Object, e As KeyEventArgs) Handles SearchText.KeyDown
        ' The Down arrow moves keyboard focus from the search box into the tree.
        If e.KeyCode = Keys.Down Then DepartmentTree.Focus()
    End Sub

    Private Sub ClosingSelector(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Clearing the values means a caller reading the properties after a cancel sees zero and
        ' an empty name.
        If DialogResult = DialogResult.OK Then Exit Sub
        selectedClinic = 0
        selectedName = String.Empty
        selectedType = 0
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub DisposeAuthorized(sender As Object, e As EventArgs) Handles Me.Disposed
        If authorized IsNot Nothing Then authorized.Dispose()
        authorized = Nothing
    End Sub

    Private Sub SelectorKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only a plain Escape cancels. Closing then runs ClosingSelector, which clears the
        ' selection.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            e.Handled = True
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub
End Class
