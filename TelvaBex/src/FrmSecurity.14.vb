' Drives a permission workbench on the security form: a grid of functions, a checklist of the
' selected function's actions, and department-wide grant and revoke. Event handlers write grant
' changes into permission data rows through SetWorkbenchPermission, then call
' RefreshPermissionWorkbench or RefreshPermissionFunctionDetails to rebuild the grid, counters and
' status text from those rows. The shared flag PermissionWorkbenchRefreshing keeps these refreshes
' from running again inside themselves. While it is set, events raised by code that rebinds or
' refocuses controls are ignored. Grants, but not revokes, are also passed to
' CaptureWorkbenchGrantIntent, which records the granted keys with the policy store in V2 mode.
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub RefreshPermissionWorkbench()
        ' Returns early while another refresh is running, because rebinding the grid and restoring
        ' focus below raise events that lead back here.
        If Not PermissionWorkbenchReady OrElse PermissionWorkbenchRefreshing Then Return
        PermissionWorkbenchRefreshing = True
        Try
            ' The selection is read before the DataSource is replaced, so the same function can be
            ' focused again after the rebind.
            Dim selectedEntry = SelectedPermissionFunction()
            Dim selectedDepartment = TryCast(PermissionDepartments.SelectedItem, PermissionDepartmentEntry)
            Dim selectedKey = If(selectedDepartment Is Nothing, "", selectedDepartment.Key)
            Dim searchText = NormalizePermissionSearch(PermissionSearch.Text)
            Dim searchWords = searchText.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ' Each department can add an application entry; departments whose
            ' WorkbenchApplicationEntry result is Nothing are dropped.
            Dim allFunctions = PermissionWorkbenchEntries.Concat(
                PermissionDepartments.Items.Cast(Of PermissionDepartmentEntry)().Select(Function(item) WorkbenchApplicationEntry(item)).
                Where(Function(item) item IsNot Nothing)).ToList()
            For Each entry In allFunctions
                Dim root = entry.PinRoute
                entry.Pinned = root IsNot Nothing AndAlso PermissionGroupPins.ContainsKey(root.SourceCommandName)
                ' Counts how many of the entry's permission rows have Allowed set. This count
                ' drives both the "x من y" text and the tri-state Granted value.
                Dim grantedCount = entry.PermissionIDs.Where(Function(id) PermissionValueToBool(FindPermissionDataRow(id)("Allowed"))).Count()
                entry.State = grantedCount.ToString() & " من " & entry.PermissionIDs.Count.ToString()
                ' Granted is three-state: False when none are granted, True when all are, and
                ' Nothing (indeterminate) for a partial grant. For example, 2 of 5 gives Nothing.
                ' An entry with no permission IDs gets 0 of 0 and therefore False.
                entry.Granted = If(grantedCount = 0, False, If(grantedCount = entry.PermissionIDs.Count, True, CType(Nothing, Object)))
                entry.BookSummary = String.Empty
                Dim functionBookTypes = VelratoPermissionBookSelection.DocumentTypes(entry.BookResource)
                ' Only functions mapped to at least one document type get a book summary. Without
                ' loaded sheet data the summary shows a placeholder instead of counts.
                If functionBookTypes.Length > 0 Then
                    If GroupSheetData Is Nothing Then
                        entry.BookSummary = "الدفاتر (غير محمّلة)"
                    Else
                        ' Keeps only the book rows whose DocumentType belongs to this function.
                        ' The summary is then "assigned / total"; for example, 3 assigned rows out
                        ' of 7 matching rows gives "(3 / 7)".
                        Dim allowedBookTypes As HashSet(Of Integer) = New HashSet(Of Integer)(functionBookTypes)
                        Dim bookRows As List(Of DataRow) = GroupSheetData.Rows.Cast(Of DataRow)().
                                Where(Function(book) allowedBookTypes.Contains(CInt(book("DocumentType")))).
                                ToList()
                        entry.BookSummary = "الدفاتر (" & bookRows.Where(Function(book) CBool(book("Assigned"))).Count().ToString() &
                            " / " & bookRows.Count.ToString() & ")"
                    End If
                End If
            Next
            ' An entry is kept only if its SearchText contains every search word, and an empty
            ' search keeps all entries. OrderBy is stable, so application entries move to the top
            ' and the rest keep their existing order.
            Dim visibleEntries = allFunctions.Where(
                Function(entry) searchWords.Length = 0 OrElse searchWords.All(Function(word) entry.SearchText.Contains(word))).
                OrderBy(Function(entry) If(entry.IsApplication, -1, 0)).ToList()
            PermissionFunctions.DataSource = visibleEntries
            ' Focus is restored by matching PinRoute.SourceCommandName rather than by index,
            ' because filtering can change row positions. An entry without a PinRoute cannot be
            ' restored.
            If selectedEntry IsNot Nothing AndAlso selectedEntry.PinRoute IsNot Nothing Then
                Dim selectedIndex = visibleEntries.FindIndex(
                    Function(entry) entry.PinRoute IsNot Nothing AndAlso entry.PinRoute.SourceCommandName = selectedEntry.PinRoute.SourceCommandName)
                If selectedIndex >= 0 Then PermissionFunctionsView.FocusedRowHandle = PermissionFunctionsView.GetRowHandle(selectedIndex)
            End If
            SynchronizeWorkbenchDepartment()
            PermissionFunctionTitle.Text = (If(searchWords.Length > 0, "نتائج البحث في جميع الأقسام",
                If(selectedDepartment Is Nothing, "الوظائف", selectedDepartment.Caption))) & "  (" & visibleEntries.Count & ")"
            ' The status counts cover VisibleWorkbenchPermissionIDs, not the grid rows. Unsaved
            ' changes are detected by comparing the current signature with the stored baseline.
            Dim visibleIDs = VisibleWorkbenchPermissionIDs()
            Dim visibleGrantedCount = visibleIDs.Where(Function(id) PermissionValueToBool(FindPermissionDataRow(id)("Allowed"))).Count()
            StatusLabel.Text = "الصلاحيات الممنوحة: " & visibleGrantedCount & " من " & visibleIDs.Count & PermissionV2SelectAllSummary()
            If PermissionWorkbenchBaseline IsNot Nothing AndAlso PermissionWorkbenchSignature() <> PermissionWorkbenchBaseline Then StatusLabel.Text &= "    |    تعديلات غير محفوظة"
            ' PermissionStatusNote is shown once: it is put in front of the status text and then
            ' cleared, so the next refresh no longer shows it.
            If PermissionStatusNote <> String.Empty Then
                StatusLabel.Text = PermissionStatusNote & "    |    " & StatusLabel.Text
                PermissionStatusNote = String.Empty
            End If
            RefreshPermissionFunctionDetails()
        Finally
            ' Reset in Finally so that an exception during refresh does not leave every later
            ' refresh and event handler blocked.
            PermissionWorkbenchRefreshing = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills the action checklist for the focused function and sets the enable and check state of
    ''' the detail controls.
    ''' </summary>
    Private Sub RefreshPermissionFunctionDetails()
        Dim selectedEntry = SelectedPermissionFunction()
        Dim permissionIDs = If(selectedEntry Is Nothing, New List(Of Integer)(), selectedEntry.PermissionIDs)
        ' The list is rebuilt only when the IDs differ from the current items in count or at any
        ' position. Otherwise only the check states are updated in place.
        Dim rebuild = PermissionActions.Items.Count <> permissionIDs.Count
        If Not rebuild Then
            For i = 0 To permissionIDs.Count - 1
                If CInt(PermissionActions.Items(i).Value) <> permissionIDs(i) Then
                    rebuild = True
                    Exit For
                End If
            Next
        End If
        If rebuild Then PermissionActions.Items.Clear()
        For i = 0 To permissionIDs.Count - 1
            Dim definitionRow = FindPermissionDataRow(permissionIDs(i))
            Dim actionCaption = Convert.ToString(definitionRow("BaseCaption"))
            ' When selectedEntry is Nothing, permissionIDs is empty and the loop does not run, so
            ' selectedEntry is never read as Nothing here. The entry's own row is labelled as
            ' access to the function when it has a resource key, and as a plain allow otherwise.
            If permissionIDs(i) = selectedEntry.RowID Then actionCaption = If(Convert.ToString(definitionRow("ResourceKey")) <> "", "الدخول إلى الوظيفة", "السماح")
            If selectedEntry.IsApplication Then actionCaption = "السماح بالدخول"
            Dim state = If(PermissionValueToBool(definitionRow("Allowed")), CheckState.Checked, CheckState.Unchecked)
            If rebuild Then
                PermissionActions.Items.Add(New CheckedListBoxItem(permissionIDs(i), actionCaption, state))
            Else
                PermissionActions.SetItemCheckState(i, state)
            End If
        Next
        PermissionDetailTitle.Text = If(selectedEntry Is Nothing, "الصلاحيات", selectedEntry.Caption)
        PermissionEmpty.Text = If(selectedEntry Is Nothing, "لا توجد نتائج", "الصلاحيات المتاحة")
        ' Grant and revoke act on the whole selected department, so both need a department as well
        ' as a function.
        PermissionGrantFunction.Enabled = selectedEntry IsNot Nothing AndAlso PermissionDepartments.SelectedItem IsNot Nothing
        PermissionRevokeFunction.Enabled = PermissionGrantFunction.Enabled
        PermissionAllActions.Enabled = permissionIDs.Count > 0
        ' "All actions" is checked only when at least one action exists and every action is
        ' allowed. Setting it here happens while the refresh flag is set, so its CheckedChanged
        ' handler ignores the change.
        PermissionAllActions.Checked = permissionIDs.Count > 0 AndAlso permissionIDs.All(
            Function(id) PermissionValueToBool(FindPermissionDataRow(id)("Allowed")))
        Dim resourceKey = If(selectedEntry Is Nothing OrElse selectedEntry.IsApplication,
            "", Convert.ToString(FindPermissionDataRow(selectedEntry.RowID)("ResourceKey")))
        ' The scope editor is enabled only for non-application functions whose resource key has a
        ' "View" action in the catalog. Otherwise its value is cleared to Nothing.
        Dim documentScope = resourceKey <> "" AndAlso SilaPermissionCatalog.ResourceDefinitions(resourceKey).Any(
            Function(definition) definition.ActionName = "View")
        PermissionScope.Enabled = documentScope
        PermissionScopeLabel.Enabled = documentScope
        PermissionScope.EditValue = If(documentScope, FindPermissionDataRow(selectedEntry.RowID)("ScopeMode"), Nothing)
    End Sub

    Private Sub PermissionDepartments_SelectedIndexChanged(
            sender As Object, e As EventArgs) Handles PermissionDepartments.SelectedIndexChanged
        If PermissionWorkbenchRefreshing Then Return
        ' Clears the search while the flag is set, so the search handler's refresh returns early.
        ' The department change then produces a single refresh instead of two.
        PermissionWorkbenchRefreshing = True
        PermissionSearch.EditValue = String.Empty
        PermissionWorkbenchRefreshing = False
        RefreshPermissionWorkbench()
    End Sub

    Private Sub PermissionSearch_EditValueChanged(sender As Object, e As EventArgs) Handles PermissionSearch.EditValueChanged
        RefreshPermissionWorkbench()
    End Sub

    Private Sub PermissionSearch_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles PermissionSearch.ButtonClick
        ' Clearing EditValue raises EditValueChanged, which refreshes the grid.
        PermissionSearch.EditValue = String.Empty
        PermissionSearch.Focus()
    End Sub

    ''' <summary>
    ''' Any change to these group settings triggers a full refresh, which also recalculates the
    ''' unsaved-changes marker in the status bar.
    ''' </summary>
    Private Sub PermissionWorkbenchPolicyChanged(sender As Object, e As EventArgs) Handles _
        GroupName.EditValueChanged, TempAlkhasmNisba.EditValueChanged, UserSarType.EditValueChanged,
        AlkhasmType.EditValueChanged, AlkhasmNisba.EditValueChanged
        RefreshPermissionWorkbench()
    End Sub

    Private Sub PermissionFunctions_FocusedRowChanged(
            sender As Object, e As FocusedRowChangedEventArgs) Handles PermissionFunctionsView.FocusedRowChanged
        ' Runs a lighter path than a full refresh: it syncs the department and the details without
        ' rebinding the grid. Focus changes made during a refresh are ignored, because the refresh
        ' updates the details itself at its end.
        If Not PermissionWorkbenchReady OrElse PermissionWorkbenchRefreshing Then Return
        PermissionWorkbenchRefreshing = True
        Try
            SynchronizeWorkbenchDepartment()
            RefreshPermissionFunctionDetails()
        Finally
            PermissionWorkbenchRefreshing = False
        End Try
    End Sub

    Private Sub SetWorkbenchPermission(rowID As Integer, allowed As Boolean)
        Dim rowData = FindPermissionDataRow(rowID)
        ' Missing rows, and rows for which WorkbenchRowHasPermission returns false, are skipped
        ' without any change.
        If rowData Is Nothing OrElse Not WorkbenchRowHasPermission(rowData) Then Return
        PermissionTreeLoading = True
        Try
            ' The Access column is kept equal to Allowed only for rows that have an Access key. A
            ' grant also grants the row's requirements, but a revoke leaves requirements
            ' untouched.
            rowData("Allowed") = allowed
            If PermissionV2Key(rowData, "Access") <> String.Empty Then rowData("Access") = allowed
            If allowed Then GrantPermissionV2Requirements(rowID)
        Finally
            PermissionTreeLoading = False
        End Try
    End Sub

    Private Sub PermissionActions_ItemCheck(
            sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles PermissionActions.ItemCheck
        ' The index is range-checked because the list can be cleared and rebuilt by
        ' RefreshPermissionFunctionDetails. Events raised during a refresh are ignored.
        If PermissionWorkbenchRefreshing OrElse Not PermissionWorkbenchReady OrElse
           e.Index < 0 OrElse e.Index >= PermissionActions.Items.Count Then Return
        ' e.State is the new check state. If the group-name check fails, nothing is written, but
        ' the counters are still updated.
        If EnsureGroupNameForPermissionSelection() Then
            SetWorkbenchPermission(CInt(PermissionActions.Items(e.Index).Value), e.State = CheckState.Checked)
        End If
        UpdatePermissionV2Counters()
    End Sub

    Private Sub SetWorkbenchFunctionPermissions(allowed As Boolean)
        SetWorkbenchEntryPermissions(SelectedPermissionFunction(), allowed)
    End Sub

    ''' <summary>
    ''' Collects every permission key granted on the given rows and on their module requirement
    ''' rows, and passes them to the policy store. It only runs in V2 mode when tree data is loaded.
    ''' </summary>
    Private Sub CaptureWorkbenchGrantIntent(rowIDs As IEnumerable(Of Integer))
        If Not PermissionTreeV2Mode OrElse PermissionTreeData Is Nothing Then Return
        Dim closedRoots = New HashSet(Of Integer)(rowIDs)
        ' Loops over a snapshot because the set grows inside the loop. Requirement rows added here
        ' are not expanded further, so only one level of requirements is followed.
        For Each rowID In closedRoots.ToArray()
            Dim ownerRow = FindPermissionDataRow(rowID)
            If ownerRow IsNot Nothing Then _
                closedRoots.UnionWith(PermissionV2RequirementRowIDs(Convert.ToString(ownerRow("ModuleKey"))))
        Next
        Dim grantedKeys = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each rowID In closedRoots
            Dim rowData = FindPermissionDataRow(rowID)
            If rowData Is Nothing Then Continue For
            For Each actionName In PermissionV2Actions
                Dim key = PermissionV2Key(rowData, actionName)
                If key <> String.Empty AndAlso PermissionValueToBool(rowData(actionName)) Then grantedKeys.Add(key)
            Next
        Next
        ' Derived keys are added in a single pass, so a chain only resolves if the definitions are
        ' in order. For example, if C derives from B and B from A, C is added only when B's
        ' definition comes before C's.
        For Each derived In PermissionV2DerivedDefinitions()
            If grantedKeys.Contains(derived.DerivedFromKey) Then grantedKeys.Add(derived.PermissionKey)
        Next
        ' When nothing is granted, the existing PermissionV2FullGrantCommand is kept unchanged.
        ' Otherwise the previous command is passed in when building the new one.
        If grantedKeys.Count = 0 Then Return
        PermissionV2FullGrantCommand = SilaPermissionPriorPolicyStore.CaptureNativeSelectionGrantCommand(
            PermissionNativeRoleStamp, PermissionV2ProfileVersions, grantedKeys, PermissionV2FullGrantCommand)
    End Sub

    Private Sub SetWorkbenchEntryPermissions(entry As PermissionFunctionEntry, allowed As Boolean)
        If entry Is Nothing OrElse Not EnsureGroupNameForPermissionSelection() Then Return
        For Each permissionID In entry.PermissionIDs
            SetWorkbenchPermission(permissionID, allowed)
        Next
        ' Only grants are recorded as intent; revokes change the rows alone.
        If allowed Then CaptureWorkbenchGrantIntent(entry.PermissionIDs)
        UpdatePermissionV2Counters()
    End Sub

    Private Sub PermissionGrantFunction_Click(sender As Object, e As EventArgs) Handles PermissionGrantFunction.Click
        ' The button acts on every non-application function of the selected department, not only
        ' on the focused function.
        SetWorkbenchDepartmentPermissions(True)
    End Sub

    Private Sub PermissionAllActions_CheckedChanged(sender As Object, e As EventArgs) Handles PermissionAllActions.CheckedChanged
        If PermissionWorkbenchRefreshing OrElse Not PermissionWorkbenchReady Then Return
        SetWorkbenchFunctionPermissions(PermissionAllActions.Checked)
        RefreshPermissionWorkbench()
    End Sub

    Private Sub PermissionRevokeFunction_Click(sender As Object, e As EventArgs) Handles PermissionRevokeFunction.Click
        SetWorkbenchDepartmentPermissions(False)
    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate batch the grid repaint across many row writes, and EndUpdate runs
    ''' even if a write throws.
    ''' </summary>
    Private Sub SetWorkbenchDepartmentPermissions(allowed As Boolean)
        Dim department = TryCast(PermissionDepartments.SelectedItem, PermissionDepartmentEntry)
        If department Is Nothing OrElse Not EnsureGroupNameForPermissionSelection() Then Return
        PermissionFunctionsView.BeginUpdate()
        Try
            ' Distinct keeps a permission shared by several functions of the department from being
            ' written twice.
            For Each rowID In PermissionWorkbenchEntries.Where(Function(entry) Not entry.IsApplication AndAlso entry.ModuleKey = department.Key).
                SelectMany(Function(entry) entry.PermissionIDs).Distinct()
                SetWorkbenchPermission(rowID, allowed)
            Next
            If allowed Then
                For Each entry In PermissionWorkbenchEntries.Where(Function(item) Not item.IsApplication AndAlso item.ModuleKey = department.Key)
                    GrantFullDocumentScope(FindPermissionDataRow(entry.RowID))
                Next
            End If
            ' On revoke, a requirement that another department also lists is kept, so revoking one
            ' department does not break the others. On grant, all requirements are set.
            For Each requirementID In department.RequirementIDs
                If Not allowed AndAlso
                   PermissionDepartments.Items.Cast(Of PermissionDepartmentEntry)().
                     Any(Function(item) item IsNot department AndAlso item.RequirementIDs.Contains(requirementID)) Then Continue For
                SetWorkbenchPermission(requirementID, allowed)
            Next
            If allowed Then
                CaptureWorkbenchGrantIntent(PermissionWorkbenchEntries.Where(
                    Function(item) Not item.IsApplication AndAlso item.ModuleKey = department.Key).
                    SelectMany(Function(entry) entry.PermissionIDs).Concat(department.RequirementIDs))
            End If
            UpdatePermissionV2Counters()
        Finally
            PermissionFunctionsView.EndUpdate()
        End Try
    End Sub

    Private Sub ToggleWorkbenchFunction(entry As PermissionFunctionEntry)
        If entry Is Nothing OrElse PermissionWorkbenchRefreshing OrElse Not PermissionWorkbenchReady Then Return
        ' Only an entry that is fully granted is revoked. Partially granted (Nothing) and
        ' ungranted entries are both granted.
        Dim shouldGrant = Not (TypeOf entry.Granted Is Boolean AndAlso CBool(entry.Granted))
        ' Focus moves to the toggled row first, so the refresh that follows restores it by
        ' PinRoute.
        PermissionFunctionsView.FocusedRowHandle = PermissionFunctionsView.LocateByValue("RowID", entry.RowID)
        SetWorkbenchEntryPermissions(entry, shouldGrant)
        RefreshPermissionWorkbench()
    End Sub

    Private Sub PermissionFunctions_GrantedClick(
            sender As Object, e As RowCellClickEventArgs) Handles PermissionFunctionsView.RowCellClick
        ' Only a left click in the Granted column toggles; clicks in other cells are left to the
        ' grid.
        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "Granted" AndAlso e.Button = MouseButtons.Left Then
            ToggleWorkbenchFunction(TryCast(PermissionFunctionsView.GetRow(e.RowHandle), PermissionFunctionEntry))
        End If
    End Sub

    Private Sub PermissionFunctions_GrantedKey(sender As Object, e As KeyEventArgs) Handles PermissionFunctionsView.KeyDown
        ' In the BookSummary column, Enter, Space and F4 open the book selection and the key is
        ' suppressed. In any other column, Space toggles the function's grant.
        If PermissionFunctionsView.FocusedColumn IsNot Nothing AndAlso PermissionFunctionsView.FocusedColumn.FieldName = "BookSummary" Then
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.F4 Then
                e.Handled = True
                e.SuppressKeyPress = True
                OpenFunctionBooks()
            End If
        ElseIf e.KeyCode = Keys.Space Then
            e.Handled = True
            ToggleWorkbenchFunction(SelectedPermissionFunction())
        End If
    End Sub

    Private Sub PermissionFunctions_BookEditor(
            sender As Object, e As CustomRowCellEditEventArgs) Handles PermissionFunctionsView.CustomRowCellEdit
        ' The editor is chosen per row: functions with document types get the books editor with
        ' its button, and all others get the no-books editor.
        If e.Column.FieldName = "BookSummary" Then
            Dim entry = TryCast(PermissionFunctionsView.GetRow(e.RowHandle), PermissionFunctionEntry)
            e.RepositoryItem = If(entry IsNot Nothing AndAlso
                VelratoPermissionBookSelection.DocumentTypes(entry.BookResource).Length > 0,
                PermissionBooksEditor, PermissionNoBooksEditor)
        End If
    End Sub

    Private Sub PermissionBooksEditor_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles PermissionBooksEditor.ButtonClick
        OpenFunctionBooks()
    End Sub

    Private Sub TreeListPermissions_LegacyBooksFocus(
            sender As Object, e As FocusedNodeChangedEventArgs) Handles TreeListPermissions.FocusedNodeChanged
        UpdateLegacyFunctionBooksButton()
    End Sub

    ''' <summary>
    ''' Clears functionCaption first, so callers get an empty caption on every early return. It
    ''' returns an empty resource in V2 mode, when no tree node is focused, or when the node's
    ''' FieldName has no legacy book resource.
    ''' </summary>
    Private Function FocusedLegacyBookResource(ByRef functionCaption As String) As String
        functionCaption = String.Empty
        If PermissionTreeV2Mode OrElse TreeListPermissions.FocusedNode Is Nothing Then Return String.Empty
        Dim resource = VelratoPermissionBookSelection.LegacyFunctionResource(
            Convert.ToString(TreeListPermissions.FocusedNode.GetValue("FieldName")))
        If resource = String.Empty Then Return String.Empty
        functionCaption = Convert.ToString(TreeListPermissions.FocusedNode.GetValue("Caption"))
        Return resource
    End Function
End Class
