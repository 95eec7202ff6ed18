' Shows a modal dialog that lists item categories as a tree and lets the user pick one category or
' tick several. Prepare loads the categories through the item master data service, filters them
' with the selector logic and binds the list to the tree. The shared SelectCategory and
' SelectCategories functions create the form, prepare it, show it and return what was confirmed.
' While _isPreparing is set, programmatic changes to the search box or the filter do not run the
' search handling. Whenever a choice is confirmed or the form closes, CaptureState saves the view:
' the search text, the focused node, the top node and the expanded nodes.
Imports DevExpress.Utils
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmItemCategoryTreeSelector

    ''' <summary>
    ''' Starts empty and is replaced only by ConfirmFocusedSelection, which fills it, or by Prepare
    ''' and CancelSelection, which reset it.
    ''' </summary>
    Private _selectionResult As New SilaItemCategorySelectionResult()
    Private _connectionString As String = ""
    ''' <summary>
    ''' Used with the connection string and _includeInactive as the key under which CaptureState
    ''' saves the view, so each caller context keeps its own view.
    ''' </summary>
    Private _contextKey As String = "Default"
    Private _includeInactive As Boolean
    ''' <summary>
    ''' Guard flag that makes the search and column filter handlers ignore changes made by code,
    ''' such as clearing the search box during a reset or a rebind.
    ''' </summary>
    Private _isPreparing As Boolean
    ''' <summary>
    ''' The trimmed search text from the last filter change; HandleCategoryFilterChanged compares
    ''' against it to detect the step from some text to empty.
    ''' </summary>
    Private _lastSearchText As String = ""
    ''' <summary>
    ''' The filtered list bound to the tree, also searched by FocusBestSearchResult, so it must be
    ''' replaced whenever the tree is rebound.
    ''' </summary>
    Private _selectableCategories As New List(Of VelratoItemCategoryLookup)()
    ''' <summary>
    ''' Set by Prepare so the first Shown event repeats the fresh-opening reset once the tree is on
    ''' screen.
    ''' </summary>
    Private _freshOpeningPending As Boolean
    Private _selectMultiple As Boolean
    Private _selectedCategoryIds() As Long = Array.Empty(Of Long)()
    Private _allowAddSubCategory As Boolean
    Private _saveUser As Long
    ''' <summary>
    ''' Kept so that reloading after a sub-category is added calls BuildSelectableCategories with
    ''' the same arguments Prepare used.
    ''' </summary>
    Private _currentCategoryID As Long?

    Public ReadOnly Property SelectionResult As SilaItemCategorySelectionResult
        Get
            Return _selectionResult
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must run before the dialog is shown; both shared entry points call it, and PrepareMultiple
    ''' calls it after switching to check-box mode.
    ''' </summary>
    Public Sub Prepare(connectionString As String,
                       currentCategoryID As Long?,
                       includeInactive As Boolean,
                       Optional contextKey As String = "Default")

        _isPreparing = True
        _selectionResult = New SilaItemCategorySelectionResult()
        ' A null connection string is stored as empty, which makes CaptureState and AddSubCategory
        ' do nothing later.
        _connectionString = If(connectionString, "")
        ' A null or blank key falls back to "Default"; for example, "  " trims to "" and becomes
        ' "Default".
        _contextKey = If(contextKey, "").Trim()
        If _contextKey = "" Then
            _contextKey = "Default"
        End If
        _includeInactive = includeInactive
        _currentCategoryID = currentCategoryID
        Try

            Dim categories = VelratoItemMasterDataService.LoadCategories(connectionString, True)
            _selectableCategories = SilaItemCategorySelectorLogic.BuildSelectableCategories(categories, includeInactive, currentCategoryID)
            ' Clearing the data source before assigning the new list makes the tree rebuild its
            ' nodes from the fresh list.
            TreeListCategories.DataSource = Nothing
            TreeListCategories.DataSource = _selectableCategories
            ' Runs while _isPreparing is still True, so clearing the search text here does not
            ' start a search; the Finally block clears the flag even if loading throws.
            ResetFreshOpening()
            _freshOpeningPending = True
            UpdateSelectionAvailability()

        Finally

            _isPreparing = False

        End Try

    End Sub

    Private Sub FrmItemCategoryTreeSelector_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If _freshOpeningPending Then
            ResetFreshOpening()
            _freshOpeningPending = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the tree to its opening state: empty search, all nodes collapsed and the first root
    ''' focused at the top. It saves the previous _isPreparing value and restores it afterwards. A
    ''' call from inside Prepare therefore keeps the flag set, and a call from Shown leaves it
    ''' False.
    ''' </summary>
    Private Sub ResetFreshOpening()
        Dim previousPreparationState = _isPreparing
        _isPreparing = True
        Try

            SearchCategory.Text = ""
            TreeListCategories.CollapseAll()
            If TreeListCategories.Nodes.Count > 0 Then
                TreeListCategories.FocusedNode = TreeListCategories.Nodes(0)
                TreeListCategories.MakeNodeVisible(TreeListCategories.Nodes(0))
            End If
            TreeListCategories.TopVisibleNodeIndex = 0
            _lastSearchText = ""

        Finally

            _isPreparing = previousPreparationState

        End Try

    End Sub

    ''' <summary>
    ''' Single-selection entry point: the result is returned only when the dialog ended with OK and
    ''' a category was actually chosen. Otherwise a new, empty result is returned. The form is
    ''' disposed when the Using block ends, after the result has been read.
    ''' </summary>
    Public Shared Function SelectCategory(owner As IWin32Window,
                                          connectionString As String,
                                          currentCategoryID As Long?,
                                          includeInactive As Boolean,
                                          Optional contextKey As String = "Default",
                                          Optional allowAddSubCategory As Boolean = False,
                                          Optional saveUser As Long = 0) As SilaItemCategorySelectionResult

        Using selector As New FrmItemCategoryTreeSelector()
            selector.Prepare(connectionString, currentCategoryID, includeInactive, contextKey)
            ' Sub-category creation is switched on after Prepare, so the add button state is
            ' computed against the tree that is already bound.
            If allowAddSubCategory Then
                selector.EnableSubCategoryCreation(saveUser)
            End If

            If selector.ShowDialog(owner) = DialogResult.OK AndAlso selector.SelectionResult.WasSelected Then
                Return selector.SelectionResult
            End If

        End Using

        Return New SilaItemCategorySelectionResult()

    End Function

    ''' <summary>
    ''' Multi-selection entry point; it returns the ticked category IDs on OK and an empty array in
    ''' every other case.
    ''' </summary>
    Public Shared Function SelectCategories(owner As IWin32Window,
                                            connectionString As String) As Long()

        Using selector As New FrmItemCategoryTreeSelector()
            selector.PrepareMultiple(connectionString)
            If selector.ShowDialog(owner) = DialogResult.OK Then
                Return selector._selectedCategoryIds
            End If
        End Using

        Return Array.Empty(Of Long)()
    End Function

    ''' <summary>
    ''' Turns on check boxes before calling Prepare, so the UpdateSelectionAvailability call inside
    ''' Prepare already uses the multi-select branch. It always prepares without a current category,
    ''' without inactive ones, and under its own context key.
    ''' </summary>
    Friend Sub PrepareMultiple(connectionString As String)
        _selectMultiple = True
        TreeListCategories.OptionsView.CheckBoxStyle = DefaultNodeCheckBoxStyle.Check
        ' With recursive checking off, ticking a parent does not tick its children, so each
        ' category is chosen on its own.
        TreeListCategories.OptionsBehavior.AllowRecursiveNodeChecking = False
        HeaderLabel.Text = "اختيار الفئات"
        Text = "الأصناف | اختيار الفئات"
        BtnSelect.ToolTip = "استخدم المربعات لاختيار فئة واحدة أو أكثر"
        Prepare(connectionString, Nothing, False, "ShortcutCategoryPages")
    End Sub

    ''' <summary>
    ''' Maps each ticked node to its category and keeps only those the selector logic accepts with
    ''' inactive categories excluded, then returns their IDs.
    ''' </summary>
    Private Function CheckedCategories() As Long()
        Return TreeListCategories.GetAllCheckedNodes().
            Select(Function(node) TryCast(TreeListCategories.GetDataRecordByNode(node), VelratoItemCategoryLookup)).
            Where(Function(category) SilaItemCategorySelectorLogic.CanSelectCategory(category, False)).
            Select(Function(category) category.CategoryID).
            ToArray()
    End Function

    ''' <summary>
    ''' In multi-select mode the dialog closes only when at least one valid category is ticked; with
    ''' none ticked it stays open and the stored ID list is empty.
    ''' </summary>
    Private Sub ConfirmSelection()
        If Not _selectMultiple Then
            ConfirmFocusedSelection()
            Return
        End If
        _selectedCategoryIds = CheckedCategories()
        If _selectedCategoryIds.Length > 0 Then
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub TreeListCategories_AfterCheckNode(sender As Object, e As NodeEventArgs) Handles TreeListCategories.AfterCheckNode
        If _selectMultiple Then
            UpdateSelectionAvailability()
        End If
    End Sub

    Public Sub EnableSubCategoryCreation(saveUser As Long)
        _allowAddSubCategory = True
        _saveUser = saveUser
        BtnAddSubCategory.Visible = True
        UpdateSelectionAvailability()
    End Sub

    Private Sub BtnAddSubCategory_Click(sender As Object, e As EventArgs) Handles BtnAddSubCategory.Click
        AddSubCategory()
    End Sub

    ''' <summary>
    ''' Needs creation to be enabled, a connection string, and a focused parent that is active. The
    ''' new record goes out with ID 0 and is saved through the data service. On success the tree is
    ''' reloaded, the new node is focused and it is confirmed at once. For example, if the save
    ''' returns EntityID 57, node 57 is found, its ancestors are expanded, and the dialog closes
    ''' with CategoryID 57 and WasCreated set.
    ''' </summary>
    Private Sub AddSubCategory()
        If Not _allowAddSubCategory OrElse String.IsNullOrWhiteSpace(_connectionString) Then
            Return
        End If

        Dim focusedNode As TreeListNode = TreeListCategories.FocusedNode
        Dim parentCategory As VelratoItemCategoryLookup = If(focusedNode Is Nothing, Nothing, TryCast(TreeListCategories.GetDataRecordByNode(focusedNode), VelratoItemCategoryLookup))
        If parentCategory Is Nothing Then
            XtraMessageBox.Show("اختر الفئة الأب من الشجرة أولاً.", "فئة فرعية جديدة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If Not parentCategory.IsActive Then
            XtraMessageBox.Show("الفئة «" & parentCategory.CategoryName & "» موقوفة؛ لا يمكن إضافة فئة فرعية تحتها.",
                                "فئة فرعية جديدة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim categoryName = XtraInputBox.Show("اسم الفئة الفرعية تحت: " & parentCategory.DisplayPath,
                                             "فئة فرعية جديدة", "")
        ' An empty or blank name, or a cancelled input box, ends the method without saving.
        If String.IsNullOrWhiteSpace(categoryName) Then
            Return
        End If

        Dim newCategory As New VelratoItemCategoryLookup() With {
            .CategoryID = 0L,
            .CategoryCode = "",
            .CategoryName = categoryName,
            .ParentCategoryID = parentCategory.CategoryID,
            .SortOrder = 0,
            .IsActive = True,
            .TalabyaPrinter = "",
            .BarPrinter = ""
        }

        Dim saveResult As VelratoItemMasterSaveResult
        Try

            ' The user ID given to EnableSubCategoryCreation is passed on as the saving user.
            saveResult = VelratoItemMasterDataService.SaveCategory(newCategory, _connectionString, _saveUser)

        Catch ex As Exception

            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر حفظ الفئة الفرعية.",
                ex,
                "FrmItemCategoryTreeSelector.AddSubCategory",
                Me,
                "تعذر حفظ الفئة الفرعية." & Environment.NewLine & ex.Message,
                MessageBoxIcon.Error,
                "")
            Return

        End Try

        ' A missing result, a failed result or a non-positive new ID all count as failure. The
        ' service message is translated for display when a result exists.
        If saveResult Is Nothing OrElse Not saveResult.IsSuccess OrElse saveResult.EntityID <= 0 Then
            XtraMessageBox.Show(If(saveResult Is Nothing, "تعذر إكمال الحفظ؛ لم تُرجع الخدمة نتيجة.", UcItemMasterManagement.TranslateServiceMessage(saveResult.Message)),
                                "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim selectableCategoryToFocus As VelratoItemCategoryLookup = Nothing
        Try

            ' Set so that clearing the search box during the reload does not run the search
            ' handling; the Finally block always clears it.
            _isPreparing = True
            Dim categories = VelratoItemMasterDataService.LoadCategories(_connectionString, True)
            _selectableCategories = SilaItemCategorySelectorLogic.BuildSelectableCategories(categories, _includeInactive, _currentCategoryID)
            TreeListCategories.DataSource = Nothing
            TreeListCategories.DataSource = _selectableCategories
            SearchCategory.Text = ""
            _lastSearchText = ""
            selectableCategoryToFocus = _selectableCategories.FirstOrDefault(Function(c) c.CategoryID = saveResult.EntityID)
            ' The node is looked up by the tree's key value; if it is missing, nothing is expanded
            ' or focused.
            Dim newNode As TreeListNode = TreeListCategories.FindNodeByKeyID(CObj(saveResult.EntityID))
            If newNode IsNot Nothing Then
                ExpandAncestors(newNode)
                TreeListCategories.FocusedNode = newNode
                TreeListCategories.MakeNodeVisible(newNode)
            End If

        Catch ex As Exception

            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تم حفظ الفئة، لكن تعذر تحديث الشجرة.",
                ex,
                "FrmItemCategoryTreeSelector.AddSubCategory",
                Me,
                "تم حفظ الفئة، لكن تعذر تحديث الشجرة: " & ex.Message,
                MessageBoxIcon.Warning,
                "")

        Finally

            _isPreparing = False

        End Try

        UpdateSelectionAvailability()
        ' Confirmation only happens when the new category is in the selectable list.
        ' ConfirmFocusedSelection still checks it and closes the dialog with OK, and only then is
        ' the result flagged as newly created.
        If selectableCategoryToFocus IsNot Nothing Then
            ConfirmFocusedSelection()
            If _selectionResult.WasSelected Then
                _selectionResult.WasCreated = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the single-selection result from the focused node's category, after the selector
    ''' logic accepts it under the current inactive setting. The view is saved before closing, and
    ''' setting DialogResult closes the modal dialog.
    ''' </summary>
    Private Sub ConfirmFocusedSelection()
        Dim node As TreeListNode = TreeListCategories.FocusedNode
        If node Is Nothing Then
            Return
        End If

        Dim category = TryCast(TreeListCategories.GetDataRecordByNode(node), VelratoItemCategoryLookup)
        If Not SilaItemCategorySelectorLogic.CanSelectCategory(category, _includeInactive) Then
            Return
        End If

        CaptureState()
        _selectionResult = New SilaItemCategorySelectionResult() With {
            .WasSelected = True,
            .CategoryID = category.CategoryID,
            .CategoryCode = category.CategoryCode,
            .CategoryName = category.CategoryName,
            .InternalPath = category.FullPath,
            .DisplayPath = category.DisplayPath,
            .IsActive = category.IsActive
        }

        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Acts only on a left double-click over a cell or an expand button. A node with children
    ''' toggles its expansion instead of being chosen. A leaf is confirmed only in single-selection
    ''' mode, so parent categories can be chosen only with Enter or the select button.
    ''' </summary>
    Private Sub TreeListCategories_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles TreeListCategories.MouseDoubleClick
        If e.Button <> MouseButtons.Left Then
            Return
        End If

        Dim hit As TreeListHitInfo = TreeListCategories.CalcHitInfo(e.Location)
        Dim node As TreeListNode = hit?.Node
        If node Is Nothing OrElse Not CanExpandDoubleClick(hit.HitInfoType) Then
            Return
        End If

        TreeListCategories.FocusedNode = node
        If node.HasChildren Then
            node.Expanded = Not node.Expanded
        ElseIf Not _selectMultiple Then
            ConfirmFocusedSelection()
        End If
    End Sub

    Private Shared Function CanExpandDoubleClick(hitType As HitInfoType) As Boolean
        Return hitType = HitInfoType.Cell OrElse hitType = HitInfoType.Button
    End Function

    ''' <summary>
    ''' Enter and Escape are marked handled and their key press is suppressed, so the key does not
    ''' go on to other handlers.
    ''' </summary>
    Private Sub TreeListCategories_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeListCategories.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            ConfirmSelection()
        ElseIf e.KeyCode = Keys.Escape Then
            e.Handled = True
            e.SuppressKeyPress = True
            CancelSelection()
        End If
    End Sub

    Private Sub BtnSelect_Click(sender As Object, e As EventArgs) Handles BtnSelect.Click
        ConfirmSelection()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        CancelSelection()
    End Sub

    ''' <summary>
    ''' Repeats the Enter and Escape handling at form level, so the same confirm and cancel paths
    ''' run when the key reaches the form.
    ''' </summary>
    Private Sub FrmItemCategoryTreeSelector_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode <> Keys.Escape AndAlso e.KeyCode <> Keys.Enter Then
            Return
        End If

        e.Handled = True
        e.SuppressKeyPress = True
        If e.KeyCode = Keys.Enter Then
            ConfirmSelection()
        Else
            CancelSelection()
        End If
    End Sub

    ''' <summary>
    ''' Clears both kinds of result so the caller sees no selection, then closes with Cancel. The
    ''' view is saved here only in single-selection mode; FormClosing saves it again in both modes.
    ''' </summary>
    Private Sub CancelSelection()
        _selectedCategoryIds = Array.Empty(Of Long)()
        If Not _selectMultiple Then
            CaptureState()
        End If
        _selectionResult = New SilaItemCategorySelectionResult()
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub TreeListCategories_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles TreeListCategories.FocusedNodeChanged
        UpdateSelectionAvailability()
    End Sub

    Private Sub SearchCategory_EditValueChanged(sender As Object, e As EventArgs) Handles SearchCategory.EditValueChanged
        If Not _isPreparing Then
            HandleCategoryFilterChanged()
        End If
    End Sub

    Private Sub TreeListCategories_ColumnFilterChanged(sender As Object, e As EventArgs) Handles TreeListCategories.ColumnFilterChanged
        If Not _isPreparing Then
            HandleCategoryFilterChanged()
        End If
    End Sub

    ''' <summary>
    ''' An empty search resets the tree only when the previous search had text. For example, going
    ''' from "ab" to "" collapses the tree and focuses the first root, while a filter change with
    ''' the box already empty changes nothing. Any other text focuses the best match.
    ''' </summary>
    Private Sub HandleCategoryFilterChanged()
        Dim searchText = SearchCategory.Text.Trim()
        If searchText = "" Then
            If _lastSearchText <> "" Then
                ResetAfterSearchClear()
            End If
        Else
            FocusBestSearchResult(searchText)
        End If

        _lastSearchText = searchText
        UpdateSelectionAvailability()
    End Sub

    ''' <summary>
    ''' The best match is taken from the whole selectable list, not from the visible nodes. If its
    ''' node is not in the tree, focus stays where it is.
    ''' </summary>
    Private Sub FocusBestSearchResult(searchText As String)
        Dim bestMatch = SilaItemCategorySelectorLogic.FindBestSearchMatch(_selectableCategories, searchText)
        If bestMatch Is Nothing Then
            Return
        End If

        Dim node As TreeListNode = TreeListCategories.FindNodeByKeyID(bestMatch.CategoryID)
        If node IsNot Nothing Then
            ExpandAncestors(node)
            TreeListCategories.FocusedNode = node
            TreeListCategories.MakeNodeVisible(node)
        End If
    End Sub

    Private Sub ResetAfterSearchClear()
        TreeListCategories.CollapseAll()
        If TreeListCategories.Nodes.Count > 0 Then
            TreeListCategories.FocusedNode = TreeListCategories.Nodes(0)
            TreeListCategories.MakeNodeVisible(TreeListCategories.Nodes(0))
        End If
        TreeListCategories.TopVisibleNodeIndex = 0
    End Sub

    ''' <summary>
    ''' Expands every ancestor up to the root so the given node can be seen; the node's own
    ''' expansion is left unchanged.
    ''' </summary>
    Private Shared Sub ExpandAncestors(node As TreeListNode)
        Dim parentNode = node.ParentNode
        While parentNode IsNot Nothing
            parentNode.Expanded = True
            parentNode = parentNode.ParentNode
        End While
    End Sub

    ''' <summary>
    ''' Expands each listed category whose node exists; a null list or IDs with no node are skipped.
    ''' </summary>
    Private Sub RestoreExpandedNodes(categoryIDs As IEnumerable(Of Long))
        If categoryIDs Is Nothing Then
            Return
        End If

        For Each categoryID In categoryIDs
            Dim node As TreeListNode = TreeListCategories.FindNodeByKeyID(categoryID)
            If node IsNot Nothing Then
                node.Expanded = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Focuses the stored category only when its node exists and is visible; a null ID does
    ''' nothing.
    ''' </summary>
    Private Sub RestoreFocusedNode(categoryID As Long?)
        If Not categoryID.HasValue Then
            Return
        End If

        Dim node As TreeListNode = TreeListCategories.FindNodeByKeyID(categoryID.Value)
        If node IsNot Nothing AndAlso node.Visible Then
            TreeListCategories.FocusedNode = node
            TreeListCategories.MakeNodeVisible(node)
        End If
    End Sub

    Private Sub RestoreTopVisibleNode(categoryID As Long?)
        If Not categoryID.HasValue Then
            Return
        End If

        Dim node As TreeListNode = TreeListCategories.FindNodeByKeyID(categoryID.Value)
        If node IsNot Nothing AndAlso node.Visible Then
            ' The node is brought into view first so it gets a visible index; a negative index
            ' means it is not in the visible list, and scrolling is skipped.
            TreeListCategories.MakeNodeVisible(node)
            Dim visibleIndex As Integer = TreeListCategories.GetVisibleIndexByNode(node)
            If visibleIndex >= 0 Then
                TreeListCategories.TopVisibleNodeIndex = visibleIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' In multi-select mode the select button and status show how many ticked categories are valid.
    ''' In single mode both follow the focused category, and the add button also needs an active
    ''' focused category. The category name is read only when the select button is enabled.
    ''' </summary>
    Private Sub UpdateSelectionAvailability()
        If _selectMultiple Then
            Dim selectedCount = CheckedCategories().Length
            BtnSelect.Enabled = selectedCount > 0
            StatusLabel.Text = If(selectedCount > 0, "الفئات المختارة: " & selectedCount.ToString(), "ضع علامة بجوار كل فئة تريد اختيارها.")
            Return
        End If

        Dim node As TreeListNode = TreeListCategories.FocusedNode
        Dim category = If(node Is Nothing, Nothing, TryCast(TreeListCategories.GetDataRecordByNode(node), VelratoItemCategoryLookup))
        BtnSelect.Enabled = SilaItemCategorySelectorLogic.CanSelectCategory(category, _includeInactive)
        BtnAddSubCategory.Enabled = _allowAddSubCategory AndAlso category IsNot Nothing AndAlso category.IsActive
        StatusLabel.Text = If(BtnSelect.Enabled, "الفئة المختارة: " & category.CategoryName, "اختر فئة من الدليل.")
    End Sub

    ''' <summary>
    ''' Does nothing without a connection string, because the saved state is stored under it. The
    ''' top node is found from the top visible index. Expanded IDs come from the whole node list, so
    ''' expanded nodes inside collapsed parents are recorded too.
    ''' </summary>
    Private Sub CaptureState()
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return
        End If

        Dim state As New SilaItemCategorySelectorState() With {
            .SearchText = SearchCategory.Text.Trim()
        }

        Dim focusedNode As TreeListNode = TreeListCategories.FocusedNode
        Dim focusedCategory = If(focusedNode Is Nothing, Nothing, TryCast(TreeListCategories.GetDataRecordByNode(focusedNode), VelratoItemCategoryLookup))
        If focusedCategory IsNot Nothing Then
            state.FocusedCategoryID = focusedCategory.CategoryID
        End If

        Dim topNode As TreeListNode = TreeListCategories.GetNodeByVisibleIndex(TreeListCategories.TopVisibleNodeIndex)
        Dim topCategory = If(topNode Is Nothing, Nothing, TryCast(TreeListCategories.GetDataRecordByNode(topNode), VelratoItemCategoryLookup))
        If topCategory IsNot Nothing Then
            state.TopVisibleCategoryID = topCategory.CategoryID
        End If

        For Each node As TreeListNode In TreeListCategories.GetNodeList()
            If node.Expanded Then
                Dim category = TryCast(TreeListCategories.GetDataRecordByNode(node), VelratoItemCategoryLookup)
                If category IsNot Nothing Then
                    state.ExpandedCategoryIDs.Add(category.CategoryID)
                End If
            End If
        Next

        ' Stored under the connection string, the context key and the inactive setting; for
        ' example, the multi-select view under "ShortcutCategoryPages" is kept apart from the
        ' "Default" view.
        SilaItemCategorySelectorStateRegistry.Save(_connectionString, _contextKey, _includeInactive, state)

    End Sub

    ''' <summary>
    ''' Saves the view however the form closes, including by the window's close button, which does
    ''' not pass through the confirm or cancel methods.
    ''' </summary>
    Private Sub FrmItemCategoryTreeSelector_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        CaptureState()
    End Sub


End Class
