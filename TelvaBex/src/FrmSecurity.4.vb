' Builds and drives a security screen: a user lookup filtered by group, keyboard shortcuts,
' percent-formatted discount editors, and a permission tree held in a DataTable whose rows link
' through ID/ParentID. SetupSecurityPermissionTree fills that table from the main form's ribbon
' and from programmatic permissions, using AddPermissionRow with a shared ByRef counter so IDs run
' in sequence across the whole tree. A template combo builds a plan, shows a preview dialog,
' checks that the group and its buffers were not changed meanwhile, then applies the template
' through the legacy matching helpers or the V2 path. The matching helpers walk ParentID chains
' upward through FindPermissionDataRow.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars.Ribbon

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnShowUser_Click(sender As Object, e As EventArgs) Handles BtnShowUser.Click
        Dim Ref As New FrmSearch
        ' A group number that converts to zero lists every user; otherwise the list is limited to
        ' the current group.
        If OBJ.ToDec(GroupNo.Text, Nothing) = 0 Then
            ' The aliases i/no/name/Col5 feed FrmSearch's grid, and the correlated subquery
            ' fetches each user's group name by matching GroupNo.
            Ref.Query = "SELECT UserNo AS i, UserNo AS no, UserName AS name, (SELECT GroupName FROM TblSecurity WHERE a.GroupNo=GroupNo) AS Col5 FROM TblUser a"
        Else
            ' The number is formatted with the invariant culture so the SQL text always uses a dot
            ' as the decimal separator.
            Ref.Query = "SELECT UserNo AS i, UserNo AS no, UserName AS name, (SELECT GroupName FROM TblSecurity WHERE a.GroupNo=GroupNo) AS Col5 FROM TblUser a WHERE GroupNo=" & CDec(OBJ.ToDec(GroupNo.Text, Nothing)).ToString(Globalization.CultureInfo.InvariantCulture)
        End If
        Ref.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـمـسـتـخـدم"
        ' Col5 (group name) is shown and pinned on the right, and the dialog is enlarged by 50
        ' pixels each way to fit the extra column.
        Ref.GridView1.Columns.ColumnByName("colCol5").Visible = True
        Ref.GridView1.Columns.ColumnByName("colCol5").Caption = "اسـم الـمجمـوعة"
        Ref.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        Ref.Width += 50
        Ref.Height += 50
        Ref.ShowDialog()
    End Sub

    Private Sub Frm_simple_card_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape without modifiers closes the form only when VelratoEscClose.ShouldClose agrees;
        ' Exit Sub keeps the function-key mapping below from running afterwards.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            If VelratoEscClose.ShouldClose(Me) Then
                e.Handled = True
                Me.Close()
                Exit Sub
            End If
        End If

        ' F10 and F11 both save, F12 deletes, F1 starts a new record and F2 adds a user; the
        ' handlers are called with Nothing arguments.
        If e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)

        ElseIf e.KeyCode = Keys.F2 Then
            btn_add_user_Click(Nothing, Nothing)
        End If
    End Sub


    Private Sub TempAlkhasmNisba1TextChanged(sender As Object, e As EventArgs) Handles TempAlkhasmNisba.TextChanged
        Dim TextControl As TextEdit = TryCast(sender, TextEdit)

        ' Appends the " %" suffix to non-empty text that lacks it: the part before any '%' is
        ' converted and rewritten as "number %". Example: typing 5 gives "5 %" with the caret at
        ' index 1, just before the suffix. Setting Text raises TextChanged again, but the new text
        ' contains " %", so the second pass does nothing.
        If (TextControl.Text = "" Or TextControl.Text.Contains(" %")) = False Then
            Dim Ret = OBJ.ToDec(TextControl.Text.Split("%"c)(0), Nothing)
            TextControl.Text = Ret & " %"
            TextControl.SelectionStart = TextControl.Text.Length - 2

        End If

    End Sub
    ''' <summary>
    ''' Key presses go through OBJ.AllowDicemal with argument 3 before reaching the text.
    ''' </summary>
    Private Sub TempAlkhasmNisba_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TempAlkhasmNisba.KeyPress
        Dim TextControl As TextEdit = TryCast(sender, TextEdit)
        OBJ.AllowDicemal(TextControl, e, 3)
    End Sub
    ''' <summary>
    ''' Selecting all on entry lets the user overwrite the whole value, suffix included.
    ''' </summary>
    Private Sub TempAlkhasmNisba1Enter(sender As Object, e As System.EventArgs) Handles TempAlkhasmNisba.Enter
        Dim TextControl As TextEdit = TryCast(sender, TextEdit)
        TextControl.SelectAll()
    End Sub

    ''' <summary>
    ''' TempAlkhasmNisba is the visible editor and CurrAlkhasmNisba holds the value; leaving the
    ''' editor copies its text across, and the handler below copies changes back so a loaded value
    ''' appears in the editor.
    ''' </summary>
    Private Sub TempAlkhasmNisba_Leave(sender As Object, e As EventArgs) Handles TempAlkhasmNisba.Leave
        Dim TextControl As TextEdit = TryCast(sender, TextEdit)
        CurrAlkhasmNisba.Text = TextControl.Text
    End Sub

    Private Sub AlkhasmNisbaTextChanged(sender As Object, e As EventArgs) Handles CurrAlkhasmNisba.TextChanged
        TempAlkhasmNisba.Text = CurrAlkhasmNisba.Text
    End Sub

    Private Sub HospitalAlkhasmNisba_TextChanged(sender As Object, e As EventArgs) Handles AlkhasmNisba.TextChanged
        Dim TextControl As TextEdit = TryCast(sender, TextEdit)

        ' Applies the same "number %" formatting and caret placement as the TempAlkhasmNisba
        ' editor.
        If (TextControl.Text = "" Or TextControl.Text.Contains(" %")) = False Then
            Dim Ret = OBJ.ToDec(TextControl.Text.Split("%"c)(0), Nothing)
            TextControl.Text = Ret & " %"
            TextControl.SelectionStart = TextControl.Text.Length - 2

        End If
    End Sub

    Private Sub HospitalAlkhasmNisba_KeyPress(sender As Object, e As KeyPressEventArgs) Handles AlkhasmNisba.KeyPress
        Dim TextControl As TextEdit = TryCast(sender, TextEdit)
        OBJ.AllowDicemal(TextControl, e, 3)
    End Sub

    Private Sub HospitalAlkhasmNisba_Enter(sender As Object, e As EventArgs) Handles AlkhasmNisba.Enter
        TryCast(sender, TextEdit).SelectAll()
    End Sub

    Private Sub SetupSecurityPermissionTree()
        ' The V2 screen is used when enabled and its setup returns True; otherwise the legacy tree
        ' below is built.
        If SilaPermissionV2SchemaService.UseV2SecurityScreen(Nothing) Then
            If SetupSecurityPermissionTreeV2() Then Return
        End If

        ' The table is rebuilt on each call, and the two name sets are cleared so duplicate
        ' detection and known-name registration start fresh.
        PermissionTreeData = New DataTable()
        PermissionTreeData.Columns.Add("ID", GetType(Integer))
        PermissionTreeData.Columns.Add("ParentID", GetType(Integer))
        PermissionTreeData.Columns.Add("FieldName", GetType(String))
        PermissionTreeData.Columns.Add("Caption", GetType(String))
        PermissionTreeData.Columns.Add("PermissionType", GetType(String))
        PermissionTreeData.Columns.Add("Allowed", GetType(Boolean))
        PermissionTreeData.Columns.Add("SortOrder", GetType(Integer))
        PermissionTreeData.Columns.Add("ScopeTag", GetType(String))

        PermissionFieldNames.Clear()
        KnownPermissionFieldNames.Clear()
        Dim nextId As Integer = 1
        ' The root has an empty FieldName, so it never enters PermissionFieldNames; the ByRef
        ' nextId advances after each row, making IDs and SortOrder sequential.
        Dim rootId As Integer = AddPermissionRow(nextId, 0, "", "واجهات النظام", "جذر", True, ScopeGeneral)
        Dim ribbonRevealedByForm As Boolean = False
        Dim ribbonHost As FrmMain = Nothing

        ' The ribbon of an already open FrmMain is reused when one exists.
        For Each form As Form In Application.OpenForms
            If TypeOf form Is FrmMain Then
                ribbonHost = CType(form, FrmMain)
                Exit For
            End If
        Next

        ' With no main form open, a temporary one is created only to read its ribbon, and the
        ' Finally block disposes it even if AddRibbonPermissions throws.
        If ribbonHost Is Nothing Then
            ribbonHost = New FrmMain()
            ribbonRevealedByForm = True
        End If

        Try
            AddRibbonPermissions(ribbonHost.RibbonControl1, rootId, nextId)
        Finally
            If ribbonRevealedByForm Then
                ribbonHost.Dispose()
            End If
        End Try

        ' A second top-level root takes the next free ID, so runtime permissions follow all ribbon
        ' rows in ID order.
        Dim runtimeRootId As Integer = AddPermissionRow(nextId, 0, "", "صلاحيات التشغيل", "جذر", True, ScopeGeneral)
        AddProgrammaticPermissions(runtimeRootId, nextId)

        ' Rows with ParentID 0 become top-level nodes, because IDs start at 1 and no row has ID 0.
        TreeListPermissions.KeyFieldName = "ID"
        TreeListPermissions.ParentFieldName = "ParentID"
        TreeListPermissions.DataSource = PermissionTreeData

        CollapsePermissionTree()
    End Sub

    Private Sub ConfigureSecurityScreenLayout()
        BindPermissionWorkbench()

        UserSarType.Visible = True
        LabelControl2.Visible = True
        TempAlkhasmNisba.Visible = True
        LabelControl1.Visible = True
        ' The hospital discount row is shown only when the hospital scope is allowed.
        SyncHospitalPolicyRow(PermissionScopeAllowed(ScopeHospital))
    End Sub

    Private Sub SyncHospitalPolicyRow(hospitalSettingsVisible As Boolean)
        AlkhasmType.Visible = hospitalSettingsVisible
        LabelHospitalKhasmType.Visible = hospitalSettingsVisible
        AlkhasmNisba.Visible = hospitalSettingsVisible
        LabelHospitalKhasmNisba.Visible = hospitalSettingsVisible

        ' The ratio of the first row's actual height to PolicyRowHeight carries the current
        ' scaling into the group height. Example: PolicyRowHeight 30 and a first row of 45 give
        ' 1.5; showing the hospital row makes the group GroupHeight(60) * 1.5, hiding it gives
        ' GroupHeight(30) * 1.5, and the second row's height is copied from the first or set to 0.
        Dim currentRelativeHeight As Single = PolicyEditors.RowStyles(0).Height / PolicyRowHeight
        PolicyEditors.RowStyles(1).Height = If(hospitalSettingsVisible, PolicyEditors.RowStyles(0).Height, 0.0F)
        GroupControl2.Height = CInt(GroupHeight(PolicyRowHeight * If(hospitalSettingsVisible, 2, 1)) * currentRelativeHeight)
    End Sub

    ''' <summary>
    ''' Only shrinks the form: each side is capped at the working area minus 24 pixels, but never
    ''' below MinimumSize. Example: a 1366-wide area and a 900 minimum width cap the width at 1342,
    ''' so a 1400-wide form becomes 1342.
    ''' </summary>
    Private Sub ApplyResponsiveSecurityWindowBounds()
        Dim workingArea As Rectangle = Screen.FromControl(Me).WorkingArea
        Dim maxWidth As Integer = Math.Max(MinimumSize.Width, workingArea.Width - 24)
        Dim maxHeight As Integer = Math.Max(MinimumSize.Height, workingArea.Height - 24)

        Width = Math.Min(Width, maxWidth)
        Height = Math.Min(Height, maxHeight)
    End Sub

    Private Sub SetupPermissionTemplateCombo()
        If PermissionTemplateCombo Is Nothing Then Return

        ' PermissionTemplateLoading makes SelectedIndexChanged return early while the items are
        ' refilled; Finally clears it even if filling fails.
        PermissionTemplateLoading = True
        Try
            PermissionTemplateCombo.Properties.Items.Clear()
            For Each templateName As String In VelratoPermissionTemplates.AvailableNames()
                PermissionTemplateCombo.Properties.Items.Add(templateName)
            Next
            ' No template is preselected, so loading the list never applies one.
            PermissionTemplateCombo.SelectedIndex = -1
            PermissionTemplateCombo.Text = ""
        Finally
            PermissionTemplateLoading = False
        End Try
    End Sub

    Private Sub ResetPermissionTemplateSelection()
        If PermissionTemplateCombo Is Nothing Then Return

        PermissionTemplateLoading = True
        Try
            PermissionTemplateCombo.SelectedIndex = -1
            PermissionTemplateCombo.Text = ""
        Finally
            PermissionTemplateLoading = False
        End Try
    End Sub

    Private Function PermissionTemplateDefinitions() As List(Of SilaPermissionTemplateDefinition)
        Return VelratoPermissionTemplates.LegacyDefinitions()
    End Function

    ''' <summary>
    ''' The signature joins the group name, the V2 mode, and each row's Allowed, ScopeMode and V2
    ''' action values, with column names sorted ordinally so equal data always yields the same
    ''' string. Example: "Admins|False|Allowed=True;Allowed=False". Columns missing from the table
    ''' are left out.
    ''' </summary>
    Private Function PermissionTemplateBufferSignature() As String
        If PermissionTreeData Is Nothing Then Return String.Empty

        Dim actionColumnNames = PermissionTreeData.Columns.Cast(Of DataColumn)().Where(Function(column) column.ColumnName = "Allowed" OrElse column.ColumnName = "ScopeMode" OrElse PermissionV2Actions.Contains(column.ColumnName)).Select(Function(column) column.ColumnName).OrderBy(Function(name) name, StringComparer.Ordinal).ToArray()
        Return GroupName.Text & "|" & PermissionTreeV2Mode.ToString() & "|" &
               String.Join(";", PermissionTreeData.Rows.Cast(Of DataRow)().Select(Function(row) String.Join(",", actionColumnNames.Select(Function(name) name & "=" & row(name).ToString()))))
    End Function

    Private Sub PermissionTemplateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PermissionTemplateCombo.SelectedIndexChanged
        ' Ignores changes made while the combo is being filled or reset, and a cleared selection.
        If PermissionTemplateLoading OrElse PermissionTemplateCombo Is Nothing OrElse PermissionTemplateCombo.SelectedIndex < 0 Then Return
        If Not VelratoPermissionTemplates.IsAvailableForCurrentContext(PermissionTemplateCombo.Text) Then
            XtraMessageBox.Show(Me, "القالب غير متاح حسب نشاط الشركة وترخيصها الحالي. لم تتغير اختيارات الصلاحيات أو الدفاتر.", "قالب الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ResetPermissionTemplateSelection()
            Return
        End If

        ' In V2 mode the managed keys are captured once and used for both plan builds, so scope
        ' availability is judged the same way before and after the preview.
        Dim managedKeysSnapshot As HashSet(Of String) = Nothing
        If PermissionTreeV2Mode Then managedKeysSnapshot = CollectManagedPermissionV2Keys()
        Dim plan = VelratoPermissionTemplates.BuildPlan(PermissionTemplateCombo.Text, AddressOf VelratoModuleAccessService.ScopeAvailable, Function(scope) PermissionScopeAvailable(scope, managedKeysSnapshot), PermissionTreeV2Mode)
        ' The group number, buffer references and signatures are taken before the modal preview so
        ' edits or reloads made while it is open can be detected.
        Dim groupNoSnapshot = GroupNo.Text
        Dim rbufferRef = PermissionTreeData
        Dim bufferSignatureSnapshot = PermissionTemplateBufferSignature()
        Dim sheetListRef = GroupSheetData
        Dim sheetSignatureSnapshot = GroupSheetSignature()
        Using preview As New FrmPermissionTemplatePreview(plan, GroupSheetData)
            If preview.ShowDialog(Me) <> DialogResult.OK Then
                ResetPermissionTemplateSelection()
                Return
            End If

            ' Any change in group, table instance, sheet list or content cancels the apply, and
            ' the user must reopen the template.
            If groupNoSnapshot <> GroupNo.Text OrElse
               Not Object.ReferenceEquals(rbufferRef, PermissionTreeData) OrElse
               Not Object.ReferenceEquals(sheetListRef, GroupSheetData) OrElse
               sheetSignatureSnapshot <> GroupSheetSignature() OrElse
               bufferSignatureSnapshot <> PermissionTemplateBufferSignature() Then
                XtraMessageBox.Show(Me, "تغير الدور أثناء المعاينة؛ افتح القالب من جديد.", "قالب الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ResetPermissionTemplateSelection()
                Return
            End If

            ' If no group name is confirmed, the method returns here without resetting the combo.
            If Not EnsureGroupNameForPermissionSelection() Then Return

            ' The plan is rebuilt by profile name, and nothing is applied unless it can still
            ' apply and grants exactly the same keys the preview showed.
            Dim currentPlan = VelratoPermissionTemplates.BuildPlan(plan.Profile.Name, AddressOf VelratoModuleAccessService.ScopeAvailable, Function(scope) PermissionScopeAvailable(scope, managedKeysSnapshot), PermissionTreeV2Mode)
            If Not currentPlan.CanApply OrElse Not currentPlan.GrantedKeys.SetEquals(plan.GrantedKeys) Then Return
            If PermissionTreeV2Mode Then
                ApplyPermissionV2Template(plan.Profile.Name)
            Else
                ApplyPermissionTemplate(VelratoPermissionTemplates.FindLegacy(plan.Profile.Name))
            End If

            ' Book assignments from the preview are copied onto the group's sheet rows, matched by
            ' SheetID.
            If sheetListRef IsNot Nothing AndAlso preview.SelectedBooks IsNot Nothing Then
                Dim selectedBooks = preview.SelectedBooks.Rows.Cast(Of DataRow)() _
                                                           .ToDictionary(Function(row) CLng(row("SheetID")), Function(row) CBool(row("Assigned")))
                For Each row As DataRow In sheetListRef.Rows
                    row("Assigned") = selectedBooks(CLng(row("SheetID")))
                Next
                UpdateSheetStatus()
            End If

            RefreshPermissionWorkbench()
        End Using
    End Sub

    Private Sub ApplyPermissionTemplate(template As SilaPermissionTemplateDefinition)
        If PermissionTreeData Is Nothing OrElse template Is Nothing Then Return
        If Not VelratoPermissionTemplates.IsAvailableForCurrentContext(template.TemplateName) Then Return

        ' PermissionTreeLoading and BeginUpdate hold back tree handlers and redraws during the
        ' bulk change; Finally restores both.
        PermissionTreeLoading = True
        If TreeListPermissions IsNot Nothing Then TreeListPermissions.BeginUpdate()
        Try
            ' All flags are cleared first, so the result depends only on the template and not on
            ' earlier choices.
            For Each row As DataRow In PermissionTreeData.Rows
                row("Allowed") = False
            Next
            For Each row As DataRow In PermissionTreeData.Rows
                ' Exclusions are checked before inclusions, so an excluded row stays cleared even
                ' if it also matches.
                If PermissionTemplateRowExcluded(row, template) Then Continue For
                If template.AllVisible OrElse PermissionTemplateRowMatches(row, template) OrElse PermissionTemplateRowInIncludedTree(row, template) Then
                    row("Allowed") = True
                    ' Marking the ancestors keeps each granted node reachable; an ancestor is set
                    ' even if it matched an exclusion itself.
                    MarkPermissionAncestorsAllowed(row)
                End If
            Next

            TreeListPermissions.RefreshDataSource()
        Finally
            If TreeListPermissions IsNot Nothing Then TreeListPermissions.EndUpdate()
            PermissionTreeLoading = False
        End Try

        CollapsePermissionTree()
    End Sub

    Private Function PermissionTemplateRowMatches(row As DataRow, template As SilaPermissionTemplateDefinition) As Boolean
        If row Is Nothing OrElse template Is Nothing Then Return False
        Dim fieldName = row("FieldName").ToString()
        ' Rows with an empty FieldName, such as the roots, never match directly.
        If fieldName = String.Empty Then Return False

        Return PermissionTemplateFieldMatches(fieldName, template.ExactFields, template.PrefixFields)
    End Function

    Private Function PermissionTemplateRowExcluded(row As DataRow, template As SilaPermissionTemplateDefinition) As Boolean
        If row Is Nothing OrElse template Is Nothing Then Return False
        Dim fieldName = row("FieldName").ToString()
        ' A row is excluded when its own field matches the exclusion lists or when it or any
        ' ancestor matches an excluded subtree.
        If fieldName <> String.Empty AndAlso PermissionTemplateFieldMatches(fieldName, template.ExcludedFields, template.ExcludedPrefixes) Then Return True
        Return PermissionTemplateRowInTree(row, template.ExcludedSubtreeFields, template.ExcludedSubtreePrefixes)
    End Function

    Private Function PermissionTemplateRowInIncludedTree(row As DataRow, template As SilaPermissionTemplateDefinition) As Boolean
        If row Is Nothing OrElse template Is Nothing Then Return False
        Return PermissionTemplateRowInTree(row, template.SubtreeFields, template.SubtreePrefixes)
    End Function

    ''' <summary>
    ''' The name is trimmed before matching; prefixes compare ordinally ignoring case. Example: the
    ''' prefix "Rep" matches both "ReportSales" and "repList". Null or blank names never match.
    ''' </summary>
    Private Function PermissionTemplateFieldMatches(fieldName As String, exactFields As HashSet(Of String), prefixFields As List(Of String)) As Boolean
        fieldName = If(fieldName, String.Empty).Trim()
        If fieldName = String.Empty Then Return False
        If exactFields IsNot Nothing AndAlso exactFields.Contains(fieldName) Then Return True
        If prefixFields IsNot Nothing Then
            For Each prefix As String In prefixFields
                If fieldName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Walks from the row itself up through ParentID, returning True at the first node that
    ''' matches; the walk ends at ParentID 0 or below, or when a parent row cannot be found.
    ''' </summary>
    Private Function PermissionTemplateRowInTree(row As DataRow, treeFields As HashSet(Of String), treePrefixes As List(Of String)) As Boolean
        If row Is Nothing Then Return False

        Dim current As DataRow = row
        Do While current IsNot Nothing
            Dim currentField = current("FieldName").ToString()
            If PermissionTemplateFieldMatches(currentField, treeFields, treePrefixes) Then Return True

            Dim parentId As Integer = CInt(OBJ.ToDec(current("ParentID"), Nothing))
            If parentId <= 0 Then Exit Do
            current = FindPermissionDataRow(parentId)
        Loop

        Return False
    End Function

    Private Function FindPermissionDataRow(id As Integer) As DataRow
        If PermissionTreeData Is Nothing OrElse id <= 0 Then Return Nothing
        ' DataTable.Select with a filter such as "ID=5"; the first hit is returned because IDs are
        ' assigned once each.
        Dim rows = PermissionTreeData.Select("ID=" & id)
        If rows Is Nothing OrElse rows.Length = 0 Then Return Nothing
        Return rows(0)
    End Function

    Private Sub MarkPermissionAncestorsAllowed(row As DataRow)
        If row Is Nothing Then Return

        ' Starts at the parent, so the row itself is left as the caller set it; the walk stops at
        ' a non-positive ParentID or a missing row.
        Dim parentId As Integer = CInt(OBJ.ToDec(row("ParentID"), Nothing))
        Do While parentId > 0
            Dim parentRow = FindPermissionDataRow(parentId)
            If parentRow Is Nothing Then Exit Do
            parentRow("Allowed") = True
            parentId = CInt(OBJ.ToDec(parentRow("ParentID"), Nothing))
        Loop
    End Sub

    Private Sub CollapsePermissionTree()
        If TreeListPermissions Is Nothing Then Return
        TreeListPermissions.CollapseAll()
    End Sub

    Private Function AddPermissionRow(ByRef nextId As Integer, parentId As Integer, fieldName As String, caption As String, permissionType As String, allowed As Boolean, scopeTag As String) As Integer
        fieldName = If(fieldName, String.Empty).Trim()
        ' A non-empty field name already in the tree returns -1, and nextId is not advanced; empty
        ' names, used for roots and grouping rows, may repeat.
        If fieldName <> String.Empty AndAlso PermissionFieldNames.Contains(fieldName) Then Return -1

        Dim row As DataRow = PermissionTreeData.NewRow()
        row("ID") = nextId
        row("ParentID") = parentId
        row("FieldName") = fieldName
        row("Caption") = SafePermissionCaption(caption, fieldName)
        row("PermissionType") = permissionType
        row("Allowed") = allowed
        row("SortOrder") = nextId
        ' A Nothing scope tag falls back to ScopeGeneral.
        row("ScopeTag") = If(scopeTag, ScopeGeneral)
        PermissionTreeData.Rows.Add(row)

        If fieldName <> String.Empty Then
            PermissionFieldNames.Add(fieldName)
        End If

        nextId += 1
        ' The returned ID is what callers pass as parentId for child rows.
        Return CInt(row("ID"))
    End Function

    Private Sub RegisterKnownPermission(fieldName As String)
        fieldName = If(fieldName, String.Empty).Trim()
        ' KnownPermissionFieldNames collects every recognised name, separate from
        ' PermissionFieldNames, which records only names that got a tree row; blank names and
        ' names in ExcludedRibbonPermissionFields are skipped.
        If fieldName <> String.Empty AndAlso Not ExcludedRibbonPermissionFields.Contains(fieldName) Then
            KnownPermissionFieldNames.Add(fieldName)
        End If
    End Sub

    Private Sub RegisterRibbonPermissionNames(page As RibbonPage)
        If page Is Nothing Then Return

        ' Each group name is registered, and among its links only items that are BarButtonItem add
        ' their names; other item kinds are skipped.
        For Each group As RibbonPageGroup In page.Groups
            If group Is Nothing Then Continue For
            RegisterKnownPermission(group.Name)
            For Each itemLink As DevExpress.XtraBars.BarItemLink In group.ItemLinks
                Dim button As DevExpress.XtraBars.BarButtonItem = TryCast(itemLink.Item, DevExpress.XtraBars.BarButtonItem)
                If button IsNot Nothing Then RegisterKnownPermission(button.Name)
            Next
        Next
    End Sub

End Class
