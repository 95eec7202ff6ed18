' Builds the searchable permission workbench for the security form. Rows of the permission tree
' table are grouped into function entries, and each application that owns entries becomes a
' department item. BindPermissionWorkbench is the entry point: it refills
' PermissionWorkbenchEntries and PermissionDepartments while PermissionWorkbenchRefreshing is set,
' then marks the workbench ready and refreshes it. The requirement helpers gather the rows a
' module depends on, matched by layout source page, by V2 access key or by classic ribbon-page
' field. GrantPermissionV2Requirements uses them to set Allowed. Search text is folded through
' NormalizePermissionSearch so that Arabic spelling variants compare equal.
Imports System.Text
Imports System.Text.RegularExpressions
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Ready is cleared first, so ShowSecurityStatus writes to StatusLabel instead of refreshing a
    ''' half-built workbench. Outside V2 mode the legacy tree list is shown instead, and the method
    ''' stops after toggling visibility.
    ''' </summary>
    Private Sub BindPermissionWorkbench()
        PermissionWorkbenchReady = False
        PermissionWorkbench.Visible = PermissionTreeV2Mode
        TreeListPermissions.Visible = Not PermissionTreeV2Mode
        UpdateLegacyFunctionBooksButton()

        If Not PermissionTreeV2Mode OrElse PermissionTreeData Is Nothing Then Exit Sub
        ' Refreshing is cleared in Finally even if a row conversion throws. Ready is set again
        ' only when the whole rebuild completes.
        PermissionWorkbenchRefreshing = True
        Try
            PermissionWorkbenchEntries.Clear()
            PermissionDepartments.Items.Clear()

            ' Top-level rows (ParentID 0) are the applications. Their normalized module keys,
            ' compared case-insensitively, mark application-access rows, which get no function
            ' entry here; empty keys are dropped so that rows without a key are not skipped.
            Dim applicationRows = PermissionTreeData.Select("ParentID=0", "SortOrder ASC, ID ASC")
            Dim applicationKeys As New HashSet(Of String)(
                applicationRows.Select(Function(row) VelratoWorkspaceAuthorizationService.PermissionV2ModuleKey(Convert.ToString(row("ModuleKey")))).Where(Function(key) key <> String.Empty),
                StringComparer.OrdinalIgnoreCase)

            For Each row In PermissionTreeData.Select("", "SortOrder ASC, ID ASC")
                ' Action rows never become entries themselves; they are attached below to their
                ' parent's entry.
                If Convert.ToString(row("PermissionType")) = "إجراء" Then Continue For
                If applicationKeys.Contains(PermissionV2Key(row, "Access")) Then Continue For

                ' visibleRows holds the row itself when it carries a permission, plus its direct
                ' action children that do. A screen row with no key of its own but two keyed
                ' action children yields an entry whose PermissionIDs are just those two children.
                Dim visibleRows As New List(Of DataRow)
                If WorkbenchRowHasPermission(row) Then visibleRows.Add(row)
                visibleRows.AddRange(PermissionTreeData.Select("ParentID=" & CInt(row("ID")), "ID ASC").
                    Where(Function(child) Convert.ToString(child("PermissionType")) = "إجراء" AndAlso WorkbenchRowHasPermission(child)))
                If visibleRows.Count = 0 Then Continue For

                Dim moduleKey = Convert.ToString(row("ModuleKey"))
                ' The application is matched by an exact, case-sensitive ModuleKey. The direct
                ' parent row supplies Area; a root row falls back to the app-access area and gains
                ' the access prefix on its caption.
                Dim parent = applicationRows.FirstOrDefault(Function(item) Convert.ToString(item("ModuleKey")) = moduleKey)
                Dim ancestor = FindPermissionDataRow(CInt(row("ParentID")))
                Dim caption = Convert.ToString(row("BaseCaption"))
                ' Rows whose FieldName starts with RibbonPage never become entries, but the
                ' department helpers still count them as requirements.
                If Not IsClassicLayoutPermissionRow(row) Then
                    If CInt(row("ParentID")) = 0 Then caption = "دخول " & caption
                    Dim area = If(ancestor Is Nothing, "دخول التطبيق", Convert.ToString(ancestor("BaseCaption")))
                    Dim appName = If(parent Is Nothing, "", Convert.ToString(parent("BaseCaption")))
                    PermissionWorkbenchEntries.Add(New PermissionFunctionEntry With {
                    .RowID = CInt(row("ID")),
                    .ModuleKey = moduleKey,
                    .Caption = caption,
                    .Area = area,
                    .BookResource = Convert.ToString(row("ResourceKey")),
                    .PermissionIDs = visibleRows.Select(Function(item) CInt(item("ID"))).ToList,
                    .PinRoute = WorkbenchPinRoute(row),
                    .SearchText = NormalizePermissionSearch(appName & " " & area & " " & caption & " " & String.Join(" ", visibleRows.Select(Function(item)
                                                                                                                                                ' For each visible row this adds its caption, its
                                                                                                                                                ' field name and every non-empty action caption from
                                                                                                                                                ' PermissionV2Actions; the action captions are the
                                                                                                                                                ' same for every row.
                                                                                                                                                Return Convert.ToString(item("BaseCaption")) & " " & Convert.ToString(item("FieldName")) & " " & String.Join(" ", PermissionV2Actions.Select(Function(action) VelratoPermissionTemplates.ActionCaption(action)).Where(Function(label) label <> String.Empty))
                                                                                                                                            End Function)))
                })
                End If
            Next

            ' Departments follow application sort order and are added only for applications with
            ' at least one entry. The order matters, because index 0 is selected below.
            For Each parent As DataRow In applicationRows
                Dim applicationKey = Convert.ToString(parent("ModuleKey"))
                If PermissionWorkbenchEntries.Any(Function(entry) entry.ModuleKey = applicationKey) Then
                    AddWorkbenchDepartment(applicationKey, Convert.ToString(parent("BaseCaption")))
                End If
            Next
            ' Entries keyed general get a synthetic department only when no application row
            ' already produced one with that key.
            If PermissionWorkbenchEntries.Any(Function(entry) entry.ModuleKey = "general") AndAlso Not PermissionDepartments.Items.Cast(Of PermissionDepartmentEntry).Any(Function(item) item.Key = "general") Then
                AddWorkbenchDepartment("general", "صلاحيات عامة ومشتركة")
            End If
            PermissionDepartments.SelectedIndex = If(PermissionDepartments.Items.Count > 0, 0, -1)
            PermissionSearch.EditValue = String.Empty
            PermissionWorkbenchReady = True
        Finally
            PermissionWorkbenchRefreshing = False
        End Try
        ' These calls run after Finally, so they see Refreshing False and Ready True. On the early
        ' exit above, neither of them runs.
        RefreshPermissionWorkbench()
        AcceptPermissionWorkbenchChanges()
    End Sub

    Private Function IsClassicLayoutPermissionRow(row As DataRow) As Boolean
        Return row IsNot Nothing AndAlso Convert.ToString(row("FieldName")).StartsWith("RibbonPage", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Application row IDs are added separately, because the rebuild gives no entry to rows whose
    ''' access key matches an application key.
    ''' </summary>
    Private Function VisibleWorkbenchPermissionIDs() As HashSet(Of Integer)
        Dim result = New HashSet(Of Integer)(PermissionWorkbenchEntries.SelectMany(Function(entry) entry.PermissionIDs))
        For Each department As PermissionDepartmentEntry In PermissionDepartments.Items
            If department.ApplicationRowID > 0 Then result.Add(department.ApplicationRowID)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The normalized key is compared with each row's raw ModuleKey to find the application row.
    ''' ApplicationRowID stays 0 when no row matches.
    ''' </summary>
    Private Sub AddWorkbenchDepartment(key As String, caption As String)
        Dim department = New PermissionDepartmentEntry With {
        .Key = key,
        .Caption = caption,
        .Icon = WorkbenchIcon("app", key, "AppFallbackSvg", HomeNoteRowHeight)
    }
        Dim departmentModuleKey = VelratoWorkspaceAuthorizationService.PermissionV2ModuleKey(key)
        Dim applicationRow = PermissionTreeData.Rows.Cast(Of DataRow)().FirstOrDefault(Function(row) row("ModuleKey").ToString = departmentModuleKey)
        If applicationRow IsNot Nothing Then
            department.ApplicationRowID = CInt(applicationRow("ID"))
        End If
        Dim layout = PermissionWorkbenchLayout.FirstOrDefault(Function(item) item.Key = key)
        ' Rows whose FieldName equals the layout's page name or any group's source group name
        ' count as requirements.
        Dim sourcePages As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If layout IsNot Nothing Then
            sourcePages.Add(layout.SourcePageName)
            For Each group In layout.Groups
                If group.SourceGroup IsNot Nothing Then sourcePages.Add(group.SourceGroup.Name)
            Next
        End If
        ' AndAlso binds tighter than OrElse, so the inner test reads as access-key match OrElse
        ' classic page with this ModuleKey. Unlike PermissionV2RequirementRowIDs, there is no
        ' empty-FieldName guard here and no exclusion of general or additional.
        department.RequirementIDs = PermissionTreeData.Rows.Cast(Of DataRow)().
            Where(Function(row) WorkbenchRowHasPermission(row) AndAlso (sourcePages.Contains(Convert.ToString(row("FieldName"))) OrElse (departmentModuleKey <> String.Empty AndAlso PermissionV2Key(row, "Access") = departmentModuleKey OrElse IsClassicLayoutPermissionRow(row) AndAlso String.Equals(Convert.ToString(row("ModuleKey")), key, StringComparison.OrdinalIgnoreCase)))).
            Select(Function(row) CInt(row("ID"))).Distinct.ToList
        PermissionDepartments.Items.Add(department)
    End Sub

    ''' <summary>
    ''' Returns an empty list for a blank, additional or general key, or when no data is loaded.
    ''' Otherwise it returns distinct IDs in table-row order.
    ''' </summary>
    Private Function PermissionV2RequirementRowIDs(moduleKey As String) As List(Of Integer)
        Dim result As New List(Of Integer)
        If String.IsNullOrWhiteSpace(moduleKey) OrElse String.Equals(moduleKey, "additional", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(moduleKey, "general", StringComparison.OrdinalIgnoreCase) OrElse PermissionTreeData Is Nothing Then Return result
        Dim departmentModuleKey = VelratoWorkspaceAuthorizationService.PermissionV2ModuleKey(moduleKey)
        Dim layout = PermissionWorkbenchLayout.FirstOrDefault(Function(item) item.Key = moduleKey)
        Dim sourcePages As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If layout IsNot Nothing Then
            sourcePages.Add(layout.SourcePageName)
            For Each group In layout.Groups
                If group.SourceGroup IsNot Nothing Then sourcePages.Add(group.SourceGroup.Name)
            Next
        End If
        For Each row As DataRow In PermissionTreeData.Rows
            If Not WorkbenchRowHasPermission(row) Then Continue For
            Dim fieldName = Convert.ToString(row("FieldName"))
            If (fieldName <> String.Empty AndAlso sourcePages.Contains(fieldName)) OrElse
               (departmentModuleKey <> String.Empty AndAlso PermissionV2Key(row, "Access") = departmentModuleKey) OrElse
               (IsClassicLayoutPermissionRow(row) AndAlso String.Equals(Convert.ToString(row("ModuleKey")), moduleKey, StringComparison.OrdinalIgnoreCase)) Then
                result.Add(CInt(row("ID")))
            End If
        Next
        Return result.Distinct.ToList
    End Function

    ''' <summary>
    ''' Requirements that are already allowed are left untouched, including their Access value; the
    ''' row itself is skipped. Nothing happens without the row, the table or a ModuleKey column.
    ''' </summary>
    Private Sub GrantPermissionV2Requirements(rowID As Integer)
        Dim row = FindPermissionDataRow(rowID)
        If row Is Nothing OrElse PermissionTreeData Is Nothing OrElse Not PermissionTreeData.Columns.Contains("ModuleKey") Then Exit Sub
        For Each requirementID In PermissionV2RequirementRowIDs(Convert.ToString(row("ModuleKey")))
            If requirementID = rowID Then Continue For
            Dim requirementRow = FindPermissionDataRow(requirementID)
            If requirementRow IsNot Nothing AndAlso Not PermissionValueToBool(requirementRow("Allowed")) Then
                requirementRow("Allowed") = True
                If PermissionV2Key(requirementRow, "Access") <> String.Empty Then requirementRow("Access") = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lower-cases invariantly, then works per UTF-16 char. For example, "إدارة" becomes "اداره".
    ''' </summary>
    Friend Shared Function NormalizePermissionSearch(value As String) As String
        Dim normalized = If(value, String.Empty).ToLowerInvariant
        Dim builder As New StringBuilder(normalized.Length)
        For Each character In normalized
            Select Case AscW(character)
                ' Drops tatweel (U+0640), harakat U+064B–U+0652 and superscript alef (U+0670).
                ' Alef with madda or hamza becomes bare alef, alef maqsura becomes yeh, and teh
                ' marbuta becomes heh.
                Case 1600, 1611 To 1618, 1648
                Case 1570, 1571, 1573 : builder.Append("ا"c)
                Case 1609 : builder.Append("ي"c)
                Case 1577 : builder.Append("ه"c)
                ' Any whitespace char becomes a space; runs are then collapsed and the ends
                ' trimmed, so Nothing yields an empty string.
                Case Else : builder.Append(If(Char.IsWhiteSpace(character), " "c, character))
            End Select
        Next
        Return Regex.Replace(builder.ToString, "\s+", " ").Trim
    End Function

    ''' <summary>
    ''' When the workbench is ready, the note is stored for RefreshPermissionWorkbench to show.
    ''' Otherwise a non-null note goes straight to StatusLabel and the stored note is cleared; a
    ''' Nothing note leaves the label unchanged.
    ''' </summary>
    Private Sub ShowSecurityStatus(note As String)
        PermissionStatusNote = If(note, String.Empty)
        If PermissionWorkbenchReady Then
            RefreshPermissionWorkbench()
        ElseIf note IsNot Nothing Then
            StatusLabel.Text = note
            PermissionStatusNote = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the department has no application row. If several departments share
    ''' that row, the caption lists all their captions joined by an Arabic comma.
    ''' </summary>
    Private Function WorkbenchApplicationEntry(department As PermissionDepartmentEntry) As PermissionFunctionEntry
        If department.ApplicationRowID <= 0 Then Return Nothing
        Dim apps = PermissionDepartments.Items.Cast(Of PermissionDepartmentEntry)().
            Where(Function(item) item.ApplicationRowID = department.ApplicationRowID).ToList
        Dim caption = "السماح بالدخول إلى " & If(apps.Count <= 1, "تطبيق " & department.Caption,
            "تطبيق مشترك: " & String.Join("، ", apps.Select(Function(item) item.Caption)))
        ' SearchText adds the application row's access key, so searching by key finds the entry.
        ' PermissionIDs holds only the application row itself.
        Return New PermissionFunctionEntry With {
            .RowID = department.ApplicationRowID,
            .ModuleKey = department.Key,
            .Caption = caption,
            .Area = "دخول التطبيق",
            .SearchText = NormalizePermissionSearch(caption & " " & PermissionV2Key(FindPermissionDataRow(department.ApplicationRowID), "Access")),
            .IsApplication = True,
            .PermissionIDs = New List(Of Integer) From {department.ApplicationRowID}
        }
    End Function

    ''' <summary>
    ''' Selects the first department whose key equals the focused entry's ModuleKey, compared
    ''' case-sensitively. The selection stays unchanged when nothing matches or no row is focused.
    ''' </summary>
    Private Sub SynchronizeWorkbenchDepartment()
        Dim selectedItem = SelectedPermissionFunction()
        If selectedItem Is Nothing Then Exit Sub
        For departmentIndex = 0 To PermissionDepartments.Items.Count - 1
            If CType(PermissionDepartments.Items(departmentIndex), PermissionDepartmentEntry).Key = selectedItem.ModuleKey Then
                PermissionDepartments.SelectedIndex = departmentIndex
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' A row carries a permission when it has a V2 access key or a non-empty FieldName.
    ''' </summary>
    Private Function WorkbenchRowHasPermission(row As DataRow) As Boolean
        Return PermissionV2Key(row, "Access") <> String.Empty OrElse Convert.ToString(row("FieldName")) <> String.Empty
    End Function

    ''' <summary>
    ''' Returns Nothing when no row is focused or the focused row is not a function entry.
    ''' </summary>
    Private Function SelectedPermissionFunction() As PermissionFunctionEntry
        Return TryCast(PermissionFunctionsView.GetFocusedRow, PermissionFunctionEntry)
    End Function

End Class
