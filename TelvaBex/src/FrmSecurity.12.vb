' Supports the version-2 permission tree on the security form: it turns the rows of
' PermissionTreeData into case-insensitive sets of grants, managed keys and resources, and it
' saves a role on a connection and transaction the caller supplies. It also forces withheld
' document-secrecy clearances and applies permission templates to every row, and it handles the
' tree's context menu, cell drawing and cached workbench icons. Bulk edits to rows set
' PermissionTreeLoading to True and reset it in a Finally block. The secrecy rows are matched by
' their Access key.
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Takes non-root rows (ParentID above 0) and their trimmed ResourceKey, dropping blank and
    ''' legacy bridge keys. The set ignores case, so " Sales " and "sales" become one entry. While a
    ''' full-scope review is pending, the current ordinary full-grant resources are added as well.
    ''' </summary>
    Private Function CollectManagedPermissionV2Resources() As HashSet(Of String)
        Dim keys = PermissionTreeData.Rows.Cast(Of DataRow)().
            Where(Function(row) CInt(OBJ.ToDec(row("ParentID"))) > 0).
            Select(Function(row) Convert.ToString(row("ResourceKey")).Trim()).
            Where(Function(key) key <> String.Empty AndAlso Not IsLegacyBridgeResource(key))
        Dim resources As New HashSet(Of String)(keys, StringComparer.OrdinalIgnoreCase)
        If PermissionV2FullScopeReviewPending Then resources.UnionWith(FullGrantCurrentOrdinaryResources())
        Return resources
    End Function

    ''' <summary>
    ''' Returns only the key-only catalog keys whose granted state differs from the state captured
    ''' earlier in PermissionV2KeyOnlyEditStates. Note that it adds the unavailable catalog keys to
    ''' the caller's grants and managedKeys sets, so those sets come back changed.
    ''' </summary>
    Private Function CollectPermissionV2KeyOnlyChanges(grants As ISet(Of String), managedKeys As ISet(Of String), reviewedResources As ISet(Of String)) As Dictionary(Of String, Boolean)
        Dim changes As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        If PermissionV2GrantUnavailableCatalogKeys Then
            For Each key In PermissionV2UnavailableCatalogKeys()
                grants.Add(key)
                managedKeys.Add(key)
            Next
        End If
        ' A group number of 0 or less means the role is not saved yet, so there is nothing to
        ' compare. The sets have still been extended above.
        If OBJ.ToDec(GroupNo.Text) <= 0 Then Return changes
        For Each key In managedKeys
            Dim definition = SilaPermissionCatalog.Find(key)
            If Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(definition) Then Continue For
            ' Keys whose resource is in the reviewed set are skipped, so they never appear as
            ' key-only changes.
            If reviewedResources IsNot Nothing AndAlso reviewedResources.Contains(definition.ResourceKey) Then Continue For
            Dim expected As SilaPermissionRoleKeyEditState = Nothing
            ' A key-only key with no captured prior state stops the save with this exception
            ' instead of guessing a baseline.
            If Not PermissionV2KeyOnlyEditStates.TryGetValue(key, expected) Then
                Throw New InvalidOperationException("PERMISSION_PRIOR_EXPECTED_KEY_ONLY_STATE_REQUIRED")
            End If
            ' Example: the key is in grants and the captured expected.Allowed is False, so the
            ' result maps the key to True. Keys whose state matches are left out.
            If grants.Contains(key) <> expected.Allowed Then changes.Add(key, grants.Contains(key))
        Next
        Return changes
    End Function

    ''' <summary>
    ''' Returns Nothing when V2 mode is off. Otherwise it saves the role through the repository,
    ''' then commits the current intent with the versions that save returned. Both steps use the
    ''' same transaction, so the caller commits or rolls them back together.
    ''' </summary>
    Private Function SavePermissionV2Role(connection As SqlConnection, transaction As SqlTransaction, groupNoValue As Long, reviewedResources As HashSet(Of String), nativeStamp As SilaPermissionRoleEditStamp, keyOnlyChanges As Dictionary(Of String, Boolean), currentIntentContext As SilaPermissionCurrentIntentWriteContext) As Dictionary(Of String, Integer)
        If Not PermissionTreeV2Mode Then Return Nothing
        Dim grants = CollectPermissionV2Grants()
        Dim managedKeys = CollectManagedPermissionV2Keys()
        ' Unavailable catalog keys are made both granted and managed, the same extension
        ' CollectPermissionV2KeyOnlyChanges applies. Here it is applied to freshly collected sets.
        If PermissionV2GrantUnavailableCatalogKeys Then
            For Each key In PermissionV2UnavailableCatalogKeys()
                grants.Add(key) : managedKeys.Add(key)
            Next
        End If
        Dim versions = SilaPermissionV2Repository.SaveRoleManagedWithKeyOnlyChanges(connection, transaction, groupNoValue, grants,
                                               managedKeys, CollectPermissionV2Scopes(),
                                               CollectManagedPermissionV2Resources(), CLng(OBJ.ToDec(User)),
                                               reviewedResources, PermissionV2ProfileVersions,
                                               nativeStamp, keyOnlyChanges, PermissionV2KeyOnlyEditStates)
        ' Runs after the repository save because it needs the returned versions.
        SilaPermissionPriorPolicyStore.CommitRoleCurrentIntent(connection, transaction,
            groupNoValue, nativeStamp, grants, managedKeys, reviewedResources,
            PermissionV2ProfileVersions, versions, currentIntentContext,
            PermissionV2FullScopeReviewPending)
        Return versions
    End Function

    ''' <summary>
    ''' Returns an empty list when there is no tree data, so callers can loop without a null check.
    ''' </summary>
    Private Function DocumentSecrecyRows() As List(Of DataRow)
        Dim rows As New List(Of DataRow)()
        If PermissionTreeData Is Nothing Then Return rows
        For Each row As DataRow In PermissionTreeData.Rows
            Dim key = PermissionV2Key(row, "Access")
            If key <> String.Empty AndAlso DocumentSecrecyFamilyKeys.Contains(key, StringComparer.OrdinalIgnoreCase) Then rows.Add(row)
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Access and Allowed are written together so the row's checkbox and its overall allowed flag
    ''' cannot disagree.
    ''' </summary>
    Private Sub SetDocumentSecrecyRow(row As DataRow, granted As Boolean)
        row("Access") = granted
        row("Allowed") = granted
    End Sub

    Private Sub PresetDocumentSecrecyGranted()
        For Each row As DataRow In DocumentSecrecyRows()
            SetDocumentSecrecyRow(row, True)
        Next
    End Sub

    ''' <summary>
    ''' Returns the notice to show, or an empty string. It asks the guard which secrecy keys would
    ''' be withheld given the ones currently ticked. When any are withheld and the classification
    ''' engine engages, it ticks those rows again and returns the engine's notice.
    ''' </summary>
    Private Function GuardDocumentSecrecyClearances(isUpdate As Boolean) As String
        Dim rows = DocumentSecrecyRows()
        If rows.Count = 0 Then
            Return String.Empty
        End If
        Dim current As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In rows
            If PermissionValueToBool(row("Access")) Then current.Add(PermissionV2Key(row, "Access"))
        Next
        ' A new role is checked as group 0 with the new-role flag passed as True.
        Dim groupNoValue As Long = If(isUpdate, CLng(OBJ.ToDec(GroupNo.Text)), 0)
        Dim requestedSurface As New HashSet(Of String)(
            rows.Select(Function(item) PermissionV2Key(item, "Access")),
            StringComparer.OrdinalIgnoreCase)
        Dim withheld = VelratoDocumentSecrecyGuard.RoleWithheldKeys(OBJ.SQLconn.ConnectionString,
                                                                 groupNoValue,
                                                                 Not isUpdate,
                                                                 requestedSurface,
                                                                 current)
        If withheld.Count = 0 Then
            Return String.Empty
        End If
        Dim classification = SilaDocumentClassificationEngine.TryEngage(OBJ.SQLconn.ConnectionString)
        ' When the engine does not engage, withheld keys stay unticked and no notice is returned.
        If classification Is Nothing Then
            Return String.Empty
        End If
        ' The flag is reset in Finally, so it goes back to False even if a row edit throws.
        PermissionTreeLoading = True
        Try
            For Each row As DataRow In rows
                If withheld.Contains(PermissionV2Key(row, "Access"), StringComparer.OrdinalIgnoreCase) Then
                    SetDocumentSecrecyRow(row, True)
                End If
            Next
        Finally
            PermissionTreeLoading = False
        End Try
        ' A failed counter refresh is only traced, so the notice is still returned after the rows
        ' have changed.
        Try
            UpdatePermissionV2Counters()
        Catch ex As Exception
            Trace.WriteLine("Secrecy clearance rows refresh failed: " & ex.Message)
        End Try
        Return VelratoDocumentSecrecyGuard.Notice(classification)
    End Function

    Private Sub BtnPermissionExplorer_Click(sender As Object, e As EventArgs) Handles BtnPermissionExplorer.Click
        Using form As New FrmPermissionExplorer()
            form.ShowDialog(Me)
        End Using
    End Sub

    Private Sub FrmSecurityPermissionExplorer_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marking the key handled stops F3 from also reaching the focused control.
        If e.KeyCode = Keys.F3 Then
            e.Handled = True
            BtnPermissionExplorer_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns without changes when the template is unavailable in the current context or its plan
    ''' cannot apply.
    ''' </summary>
    Private Sub ApplyPermissionV2Template(templateName As String)
        If Not VelratoPermissionTemplates.IsAvailableForCurrentContext(templateName) Then Return
        Dim managedKeys = CollectManagedPermissionV2Keys()
        Dim plan = VelratoPermissionTemplates.BuildPlan(templateName,
                                                     AddressOf VelratoModuleAccessService.ScopeAvailable,
                                                     Function(key) managedKeys.Contains(key), True)
        If Not plan.CanApply Then Return
        Dim grantedKeys = plan.GrantedKeys
        ' A template replaces any pending full-grant state, so those flags and the command are
        ' cleared.
        PermissionV2GrantUnavailableCatalogKeys = False
        PermissionV2FullScopeReviewPending = False
        PermissionV2FullGrantCommand = Nothing
        ' Secrecy checkboxes are saved before the rows are overwritten, then restored after the
        ' loop, so a template never changes them.
        Dim secrecyGates = DocumentSecrecyRows().ToDictionary(Function(item) PermissionV2Key(item, "Access"),
                                                              Function(item) PermissionValueToBool(item("Access")),
                                                              StringComparer.OrdinalIgnoreCase)

        PermissionTreeLoading = True
        TreeListPermissions.BeginUpdate()
        Try
            For Each row As DataRow In PermissionTreeData.Rows
                For Each action In PermissionV2Actions
                    Dim key = PermissionV2Key(row, action)
                    ' Each action column that has a key takes its value from the plan. Columns
                    ' with no key keep their value.
                    If key <> String.Empty Then row(action) = grantedKeys.Contains(key)
                Next
                ' Allowed follows the row's Access key. A row without one is allowed only under
                ' the "الإدارة" template and only when its FieldName is not blank.
                row("Allowed") = If(PermissionV2Key(row, "Access") <> String.Empty,
                    grantedKeys.Contains(PermissionV2Key(row, "Access")),
                    String.Equals(templateName, "الإدارة", StringComparison.Ordinal) AndAlso
                        Not String.IsNullOrWhiteSpace(Convert.ToString(row("FieldName"))))
                Dim resourceKey = Convert.ToString(row("ResourceKey"))
                ' Scope is set only where the row carries a ScopeMode value and its resource
                ' defines a View action, the same test PermissionV2ScopeSupported uses.
                If resourceKey <> String.Empty AndAlso Not IsDBNull(row("ScopeMode")) Then
                    If SilaPermissionCatalog.ResourceDefinitions(resourceKey).Any(Function(item) item.ActionName = "View") Then
                        row("ScopeMode") = CInt(plan.Profile.DataScope)
                    End If
                End If
            Next
            For Each row As DataRow In DocumentSecrecyRows()
                Dim granted As Boolean
                If secrecyGates.TryGetValue(PermissionV2Key(row, "Access"), granted) Then SetDocumentSecrecyRow(row, granted)
            Next
            ' The IDs of allowed rows are listed after the secrecy restore, so required grants
            ' follow the final template state, including secrecy rows.
            For Each recordId In PermissionTreeData.Rows.Cast(Of DataRow)().
                Where(Function(row) PermissionValueToBool(row("Allowed"))).
                Select(Function(row) CInt(row("ID"))).
                ToList()
                GrantPermissionV2Requirements(recordId)
            Next
            UpdatePermissionV2Counters()
        Finally
            TreeListPermissions.EndUpdate()
            PermissionTreeLoading = False
        End Try
        If plan.Profile.DiscountPercent.HasValue Then
            ' Formatted invariantly with up to two decimals: 12.5 shows as "12.5 %" and 10 as "10
            ' %".
            TempAlkhasmNisba.Text = plan.Profile.DiscountPercent.Value.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " %"
        End If
        CollapsePermissionTree()
    End Sub

    Private Sub TreeListPermissionsV2_MouseUp(sender As Object, e As MouseEventArgs) Handles TreeListPermissions.MouseUp
        ' The menu appears only for a right-click in V2 mode once a group name is ensured, and
        ' only over a node. That node is focused first.
        If Not PermissionTreeV2Mode OrElse e.Button <> MouseButtons.Right OrElse
                Not EnsureGroupNameForPermissionSelection() Then Return
        Dim hit = TreeListPermissions.CalcHitInfo(e.Location)
        If hit Is Nothing OrElse hit.Node Is Nothing Then Return
        TreeListPermissions.FocusedNode = hit.Node
        Dim menu As New ContextMenuStrip()
        Dim selectBranch = menu.Items.Add("تحديد الفرع بالكامل")
        Dim clearBranch = menu.Items.Add("إلغاء الفرع بالكامل")
        ' The handlers capture the hit node, so the branch changed is the one under the click,
        ' even if focus moves later.
        AddHandler selectBranch.Click, Sub() SetPermissionV2Branch(hit.Node, True)
        AddHandler clearBranch.Click, Sub() SetPermissionV2Branch(hit.Node, False)
        menu.Show(TreeListPermissions, e.Location)
    End Sub

    ''' <summary>
    ''' Cells that do not apply to a node are painted with the background only and marked handled,
    ''' so no value or checkbox is drawn.
    ''' </summary>
    Private Sub TreeListPermissionsV2_CustomDrawNodeCell(sender As Object, e As CustomDrawNodeCellEventArgs) Handles TreeListPermissions.CustomDrawNodeCell
        If Not PermissionTreeV2Mode OrElse e Is Nothing OrElse e.Node Is Nothing Then Return
        If e.Column Is PermissionV2ScopeColumn AndAlso Not PermissionV2ScopeSupported(e.Node) Then
            e.Cache.FillRectangle(e.Appearance.GetBackBrush(e.Cache), e.Bounds)
            e.Handled = True
            Return
        End If
        If IsPermissionV2BooleanColumn(e.Column) AndAlso
                Not PermissionV2CellSupported(e.Node, e.Column) Then
            e.Cache.FillRectangle(e.Appearance.GetBackBrush(e.Cache), e.Bounds)
            e.Handled = True
        End If
    End Sub

    Private Function PermissionV2ScopeSupported(node As TreeListNode) As Boolean
        ' False for a missing node, a non-DataRowView record or a blank ResourceKey.
        If node Is Nothing Then Return False
        Dim view = TryCast(TreeListPermissions.GetDataRecordByNode(node), DataRowView)
        If view Is Nothing Then Return False
        Dim resourceKey = Convert.ToString(view("ResourceKey"))
        Return resourceKey <> String.Empty AndAlso SilaPermissionCatalog.ResourceDefinitions(resourceKey).Any(
            Function(definition) definition.ActionName = "View")
    End Function

    ''' <summary>
    ''' Any rendering failure returns Nothing, like a missing image, so callers just skip the icon.
    ''' </summary>
    Private Shared Function RenderWorkbenchIcon(svg As SvgImage, size As Integer) As Image
        If svg Is Nothing Then Return Nothing
        Try
            Return VelratoWorkspaceThemeHelper.RenderSvgIcon(svg, New Size(size, size))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub CaptureWorkbenchIcons(layout As List(Of VelratoWorkspaceModuleDefinition))
        ' The cache is rebuilt from scratch. Modules whose icon fails to render get no entry under
        ' their "app|" key.
        PermissionWorkbenchIcons.Clear()
        If layout Is Nothing Then Return
        For Each module_ In layout
            Dim icon = RenderWorkbenchIcon(module_.SvgImage, HomeNoteRowHeight)
            If icon IsNot Nothing Then PermissionWorkbenchIcons("app|" & module_.Key) = icon
        Next
    End Sub

    ''' <summary>
    ''' Looks up "prefix|key", for example "app|Sales". A blank key or a cache miss renders the
    ''' named fallback image at the given size, and that fallback is not cached.
    ''' </summary>
    Private Function WorkbenchIcon(prefix As String, key As String, fallbackSvg As String, size As Integer) As Image
        Dim cached As Image = Nothing
        If Not String.IsNullOrWhiteSpace(key) AndAlso
                PermissionWorkbenchIcons.TryGetValue(prefix & "|" & key, cached) Then Return cached
        Return RenderWorkbenchIcon(PermissionWorkbenchImages(fallbackSvg), size)
    End Function

End Class
