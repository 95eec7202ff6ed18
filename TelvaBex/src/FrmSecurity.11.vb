' Edits and persists a version-2 role permission tree. Cell toggles and edits in
' TreeListPermissions write through to the PermissionTreeData rows, switch on whole branches and
' required permissions, and rebuild each page caption's counters. LoadPermissionV2Role fills the
' rows from a repository profile and a legacy row, then snapshots one signature string per
' resource. CollectReviewedPermissionV2Resources compares current signatures against that
' snapshot, and AcceptPermissionV2SavedState retakes the snapshot after a save. Bulk writers keep
' PermissionTreeLoading true inside BeginUpdate/EndUpdate while they change values.
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.Web.Script.Serialization
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Columns
Imports System.Text.Json

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Flips one supported boolean cell. For the Access column it also mirrors the value into the
    ''' row's Access field and the Allowed column, and granting pulls in the row's required
    ''' permissions. Only switching on cascades to child nodes; switching off leaves descendants
    ''' unchanged.
    ''' </summary>
    Private Sub TogglePermissionV2Cell(node As TreeListNode, column As TreeListColumn)
        If Not PermissionV2CellSupported(node, column) Then Return

        Dim action = PermissionV2ActionForColumn(column)
        Dim newValue = Not PermissionValueToBool(node.GetValue(column))
        PermissionTreeLoading = True
        TreeListPermissions.BeginUpdate()
        Try
            ' The cell is set before the Access handling so that the grid value and the row fields
            ' agree by the time the counters are recounted.
            node.SetValue(column, newValue)
            If action = "Access" Then
                Dim selectedRow = TryCast(TreeListPermissions.GetDataRecordByNode(node), DataRowView)
                If selectedRow IsNot Nothing Then
                    selectedRow.Row("Access") = newValue
                End If
                node.SetValue(colPermissionAllowed, newValue)
                If newValue AndAlso selectedRow IsNot Nothing Then
                    GrantPermissionV2Requirements(CInt(selectedRow.Row("ID")))
                End If
            End If

            If newValue AndAlso node.Nodes.Count > 0 Then
                SetPermissionV2Branch(node, True)
            End If
            UpdatePermissionV2Counters()
        Finally
            TreeListPermissions.EndUpdate()
            PermissionTreeLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Recursively writes one value into this node's row and every descendant row. Each action that
    ''' has a permission key is set. Allowed is set for rows with an Access key, for legacy field
    ''' rows, and for rows with children; other rows keep their Allowed value.
    ''' </summary>
    Private Sub SetPermissionV2Branch(node As TreeListNode, allowed As Boolean)
        If node Is Nothing Then Return
        Dim row = TryCast(TreeListPermissions.GetDataRecordByNode(node), DataRowView)
        If row IsNot Nothing Then
            For Each action In PermissionV2Actions
                If PermissionV2Key(row.Row, action) <> String.Empty Then row.Row(action) = allowed
            Next
            If PermissionV2Key(row.Row, "Access") <> String.Empty Then
                row.Row("Allowed") = allowed
            End If
            If PermissionV2Key(row.Row, "Access") = String.Empty AndAlso Convert.ToString(row.Row("FieldName")) <> String.Empty Then
                row.Row("Allowed") = allowed
            End If
            If node.Nodes.Count > 0 Then
                row.Row("Allowed") = allowed
            End If
        End If

        For Each childNode As TreeListNode In node.Nodes
            SetPermissionV2Branch(childNode, allowed)
        Next
    End Sub

    ''' <summary>
    ''' Reacts to a value the editor has already committed, so it does not set the cell itself. Only
    ''' the Access column mirrors into the row, cascades to the branch and grants requirements.
    ''' Counters are refreshed for every boolean column.
    ''' </summary>
    Private Sub HandlePermissionV2CellValueChanged(node As TreeListNode, column As TreeListColumn, value As Object)
        If node Is Nothing OrElse Not IsPermissionV2BooleanColumn(column) Then Return
        If PermissionV2ActionForColumn(column) = "Access" Then
            Dim row = TryCast(TreeListPermissions.GetDataRecordByNode(node), DataRowView)
            If row IsNot Nothing Then
                row.Row("Access") = PermissionValueToBool(value)
            End If
            ' The branch cascade runs even when no data record backs the node; the requirement
            ' grant below needs the row's ID.
            If PermissionValueToBool(value) AndAlso node.Nodes.Count > 0 Then
                SetPermissionV2Branch(node, True)
            End If
            If PermissionValueToBool(value) AndAlso row IsNot Nothing Then
                GrantPermissionV2Requirements(CInt(row.Row("ID")))
            End If
        End If
        UpdatePermissionV2Counters()
    End Sub

    ''' <summary>
    ''' Pages are the ParentID=0 rows. Each page caption is rebuilt from BaseCaption plus selected
    ''' and total counts over all its descendants, so repeated calls never stack suffixes.
    ''' </summary>
    Private Sub UpdatePermissionV2Counters()
        If Not PermissionTreeV2Mode OrElse PermissionTreeData Is Nothing Then Return

        For Each pageRow In PermissionTreeData.Select("ParentID=0")
            Dim descendants = PermissionV2DescendantRows(CInt(pageRow("ID")))
            ' Example: a page whose descendants have five keyed permissions, three of them on,
            ' gets a caption of BaseCaption followed by (3 من 5).
            Dim total = descendants.Sum(Function(row) PermissionV2PermissionCount(row, False))
            Dim selected = descendants.Sum(Function(row) PermissionV2PermissionCount(row, True))
            pageRow("Caption") = Convert.ToString(pageRow("BaseCaption")) & " (" & selected & " من " & total & ")"
        Next
        RefreshPermissionWorkbench()
        TreeListPermissions.RefreshDataSource()
    End Sub

    ''' <summary>
    ''' Depth-first collection: each child is added before its own descendants. It runs one Select
    ''' per visited row; a leaf yields an empty list.
    ''' </summary>
    Private Function PermissionV2DescendantRows(parentID As Integer) As List(Of DataRow)
        Dim result As New List(Of DataRow)
        For Each row As DataRow In PermissionTreeData.Select("ParentID=" & parentID.ToString())
            result.Add(row)
            result.AddRange(PermissionV2DescendantRows(CInt(row("ID"))))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Counts keyed actions, or only the true ones when selectedOnly is set. A legacy row without
    ''' an Access key but with a FieldName counts once more through Allowed. Example: Access and
    ''' Edit keys, Access true and Edit false, gives total 2 and selected 1.
    ''' </summary>
    Private Function PermissionV2PermissionCount(row As DataRow, selectedOnly As Boolean) As Integer
        Dim value = Aggregate action In PermissionV2Actions
                    Into Count(PermissionV2Key(row, action) <> String.Empty AndAlso
                               (Not selectedOnly OrElse PermissionValueToBool(row(action))))
        If PermissionV2Key(row, "Access") = String.Empty AndAlso Convert.ToString(row("FieldName")) <> String.Empty Then
            If Not selectedOnly OrElse PermissionValueToBool(row("Allowed")) Then
                value += 1
            End If
        End If
        Return value
    End Function

    ''' <summary>
    ''' Clears the pending full-grant state before loading. When the profile fails to load, it flags
    ''' PermissionV2LoadFailed and returns, leaving the displayed rows and the earlier snapshot
    ''' untouched.
    ''' </summary>
    Private Sub LoadPermissionV2Role(groupNoValue As Long, legacyRow As DataRow)
        PermissionV2GrantUnavailableCatalogKeys = False
        PermissionV2FullScopeReviewPending = False
        PermissionV2FullGrantCommand = Nothing
        Dim profile = SilaPermissionV2Repository.LoadRoleProfile(groupNoValue)
        If profile.State = SilaRoleResourceProfileState.LoadFailed Then
            PermissionV2LoadFailed = True
            XtraMessageBox.Show("تعذر تحميل صلاحيات هذه المجموعة (" & profile.Error & "). أبقينا ما هو معروض الآن، والحفظ معطل حتى يعاد فتح المجموعة بنجاح.", "صلاحيات المستخدمين", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        PermissionV2LoadFailed = False
        PermissionNativeRoleStamp = profile.NativeStamp
        PermissionV2KeyOnlyEditStates = profile.KeyOnlyEditStates
        PermissionV2PublicationPending = False
        PermissionV2UnknownGroupNo = 0
        PermissionV2CommittedGroupNo = groupNoValue
        Dim grantedKeys = profile.Grants
        Dim resourceScopes = profile.Scopes
        ' Copied into a case-insensitive dictionary, so later lookups ignore key casing.
        PermissionV2ProfileVersions = New Dictionary(Of String, Integer)(profile.ProfileVersions, StringComparer.OrdinalIgnoreCase)

        PermissionTreeLoading = True
        TreeListPermissions.BeginUpdate()
        Try
            For Each row As DataRow In PermissionTreeData.Rows
                ' Legacy-only rows read Allowed from the same-named column of legacyRow. A missing
                ' legacyRow or a missing column yields False.
                If PermissionV2Key(row, "Access") = String.Empty AndAlso Convert.ToString(row("FieldName")) <> String.Empty Then
                    Dim legacyField = Convert.ToString(row("FieldName"))
                    row("Allowed") = legacyRow IsNot Nothing AndAlso legacyRow.Table.Columns.Contains(legacyField) AndAlso PermissionValueToBool(legacyRow(legacyField))
                End If

                For Each action In PermissionV2Actions
                    Dim permissionKey = PermissionV2Key(row, action)
                    If permissionKey <> String.Empty Then
                        ' Keys present in the tree but absent from EditorAllowedKeys are
                        ' explicitly cleared, so stale values from a previously shown group do not
                        ' survive.
                        Dim allowed = profile.EditorAllowedKeys.Contains(permissionKey)
                        row(action) = allowed
                        If action = "Access" Then
                            row("Allowed") = allowed
                        End If
                    End If
                Next

                Dim resourceKey = Convert.ToString(row("ResourceKey"))
                Dim resourceScope As SilaPermissionDataScope = SilaPermissionDataScope.Own
                ' The profile scope wins. Otherwise a row that already has a ScopeMode falls back
                ' to 3 or 1 depending on LegacyShowAllForEditor. Rows with a DBNull ScopeMode and
                ' no profile entry stay DBNull.
                If resourceKey <> String.Empty AndAlso
                   resourceScopes.TryGetValue(resourceKey, resourceScope) Then
                    row("ScopeMode") = CInt(resourceScope)
                ElseIf resourceKey <> String.Empty AndAlso Not IsDBNull(row("ScopeMode")) Then
                    Dim showAllForEditor = profile.LegacyShowAllForEditor
                    row("ScopeMode") = If(showAllForEditor, 3, 1)
                End If
            Next
            UpdatePermissionV2Counters()
            CollapsePermissionTree()
        Finally
            TreeListPermissions.EndUpdate()
            PermissionTreeLoading = False
        End Try

        ' Taken after EndUpdate, so the snapshot reflects the fully loaded values that later
        ' comparisons measure against.
        CapturePermissionV2InitialResourceState()
    End Sub

    ''' <summary>
    ''' Builds one pipe-joined signature per resource. Key tokens are grouped under the catalog
    ''' definition's ResourceKey, not the row's own column; the row's ScopeMode adds a scope token.
    ''' Example: "inv.view=1|inv.edit=0|scope=2". Keys unknown to the catalog are skipped.
    ''' </summary>
    Private Sub CapturePermissionV2InitialResourceState()
        PermissionV2InitialResourceState = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If PermissionTreeData IsNot Nothing Then
            For Each row As DataRow In PermissionTreeData.Rows
                For Each action In PermissionV2Actions
                    Dim permissionKey = PermissionV2Key(row, action)
                    If permissionKey = String.Empty Then Continue For
                    Dim definition = SilaPermissionCatalog.Find(permissionKey)
                    If definition Is Nothing OrElse String.IsNullOrWhiteSpace(definition.ResourceKey) Then Continue For
                    AppendPermissionV2ResourceSignature(definition.ResourceKey, permissionKey & "=" & If(PermissionValueToBool(row(action)), "1", "0"))
                Next
                Dim resourceKey = Convert.ToString(row("ResourceKey")).Trim()
                If resourceKey <> String.Empty AndAlso Not IsDBNull(row("ScopeMode")) Then
                    AppendPermissionV2ResourceSignature(resourceKey, "scope=" & Convert.ToString(CInt(OBJ.ToDec(row("ScopeMode"), Nothing))))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends a token to an existing non-empty signature with a pipe, or starts a new signature.
    ''' </summary>
    Private Sub AppendPermissionV2ResourceSignature(resourceKey As String, token As String)
        Dim current As String = Nothing
        If PermissionV2InitialResourceState.TryGetValue(resourceKey, current) AndAlso current <> String.Empty Then
            PermissionV2InitialResourceState(resourceKey) = current & "|" & token
        Else
            PermissionV2InitialResourceState(resourceKey) = token
        End If
    End Sub

    ''' <summary>
    ''' Returns the resources treated as reviewed: managed resources whose current signature differs
    ''' from the loaded snapshot or has no snapshot, plus resources touched by a pending full-scope
    ''' review or full-grant command.
    ''' </summary>
    Private Function CollectReviewedPermissionV2Resources() As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If PermissionTreeData Is Nothing OrElse Not PermissionTreeV2Mode Then Return result

        Dim currentSignatures As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In PermissionTreeData.Rows
            For Each action In PermissionV2Actions
                Dim permissionKey = PermissionV2Key(row, action)
                If permissionKey = String.Empty Then Continue For
                Dim definition = SilaPermissionCatalog.Find(permissionKey)
                If definition Is Nothing OrElse String.IsNullOrWhiteSpace(definition.ResourceKey) Then Continue For
                AppendSignatureToken(currentSignatures, definition.ResourceKey, permissionKey & "=" & If(PermissionValueToBool(row(action)), "1", "0"))
            Next
            Dim resourceKey = Convert.ToString(row("ResourceKey")).Trim()
            If resourceKey <> String.Empty AndAlso Not IsDBNull(row("ScopeMode")) Then
                AppendSignatureToken(currentSignatures, resourceKey, "scope=" & Convert.ToString(CInt(OBJ.ToDec(row("ScopeMode"), Nothing))))
            End If
        Next

        Dim managedResources = CollectManagedPermissionV2Resources()
        For Each pair In currentSignatures
            If managedResources.Contains(pair.Key) Then
                Dim original As String = Nothing
                If Not PermissionV2InitialResourceState.TryGetValue(pair.Key, original) OrElse
                   String.IsNullOrEmpty(original) OrElse (("|" & original & "|").Contains("|" & pair.Value & "|") = False) Then
                    result.Add(pair.Key)
                End If
            End If
        Next
        ' A pending full-scope review adds every resource from FullGrantCurrentOrdinaryResources,
        ' whether or not its signature changed.
        If PermissionV2FullScopeReviewPending Then result.UnionWith(FullGrantCurrentOrdinaryResources())
        If PermissionV2FullGrantCommand IsNot Nothing Then
            For Each requestedKey In PermissionV2FullGrantCommand.RequestedKeys
                Dim definition = SilaPermissionCatalog.Find(requestedKey)
                If Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(definition) Then result.Add(definition.ResourceKey)
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Drops reviewed managed resources that no managed permission key maps to and returns how many
    ''' were removed. It returns 0 without touching the set when the set is empty or a full-scope
    ''' review is pending.
    ''' </summary>
    Private Function NormalizeReviewedPermissionV2Resources(reviewedResources As HashSet(Of String)) As Integer
        If reviewedResources Is Nothing OrElse reviewedResources.Count = 0 OrElse PermissionV2FullScopeReviewPending Then Return 0
        Dim managedResources = CollectManagedPermissionV2Resources()
        Dim authorizedResources As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each managedKey In CollectManagedPermissionV2Keys()
            Dim definition = SilaPermissionCatalog.Find(managedKey)
            If definition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(definition.ResourceKey) Then authorizedResources.Add(definition.ResourceKey)
        Next
        Return reviewedResources.RemoveWhere(Function(resourceKey) managedResources.Contains(resourceKey) AndAlso Not authorizedResources.Contains(resourceKey))
    End Function

    ''' <summary>
    ''' Same joining rule as AppendPermissionV2ResourceSignature, but into a caller-supplied
    ''' dictionary, so the current signatures can be built without disturbing the snapshot.
    ''' </summary>
    Private Shared Sub AppendSignatureToken(target As Dictionary(Of String, String), resourceKey As String, token As String)
        Dim current As String = Nothing
        If target.TryGetValue(resourceKey, current) AndAlso current <> String.Empty Then
            target(resourceKey) = current & "|" & token
        Else
            target(resourceKey) = token
        End If
    End Sub

    ''' <summary>
    ''' After a successful save, the saved values become the new baseline, and the full-grant state
    ''' is cleared so the next review only reports later edits.
    ''' </summary>
    Private Sub AcceptPermissionV2SavedState()
        If Not PermissionTreeV2Mode Then Return
        CapturePermissionV2InitialResourceState()
        PermissionV2FullScopeReviewPending = False
        PermissionV2FullGrantCommand = Nothing
    End Sub

    ''' <summary>
    ''' True when at least one of the definition's legacy field names exists as a column in the
    ''' row's table.
    ''' </summary>
    Private Shared Function LegacyFieldsPresent(row As DataRow, definition As VelratoPermissionDefinition) As Boolean
        Return row IsNot Nothing AndAlso definition IsNot Nothing AndAlso
               definition.LegacyFields.Any(Function(fieldName) row.Table.Columns.Contains(fieldName))
    End Function

    ''' <summary>
    ''' Only legacy fields that exist as columns are evaluated; with none present, defaultAllowed is
    ''' returned. LegacyAllRequired needs all of them true, otherwise any one suffices. Example:
    ''' fields A and B, where only A exists and is true, gives True in both modes.
    ''' </summary>
    Private Function LegacyPermissionAllowedFromRow(row As DataRow, definition As VelratoPermissionDefinition, defaultAllowed As Boolean) As Boolean
        If row Is Nothing OrElse definition Is Nothing OrElse definition.LegacyFields.Length = 0 Then Return defaultAllowed
        Dim fields = definition.LegacyFields.Where(Function(fieldName) row.Table.Columns.Contains(fieldName)).ToArray()
        If fields.Length = 0 Then Return defaultAllowed
        If definition.LegacyAllRequired Then
            Return fields.All(Function(fieldName) PermissionValueToBool(row(fieldName)))
        End If
        Return fields.Any(Function(fieldName) PermissionValueToBool(row(fieldName)))
    End Function

    ''' <summary>
    ''' Grants are the keyed actions whose value is true, plus derived keys whose source key is
    ''' granted. Derivation is a single pass over the derived definitions.
    ''' </summary>
    Private Function CollectPermissionV2Grants() As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In PermissionTreeData.Rows
            For Each action In PermissionV2Actions
                Dim permissionKey = PermissionV2Key(row, action)
                If permissionKey <> String.Empty AndAlso PermissionValueToBool(row(action)) Then
                    result.Add(permissionKey)
                End If
            Next
        Next

        For Each derived In PermissionV2DerivedDefinitions()
            If result.Contains(derived.DerivedFromKey) Then result.Add(derived.PermissionKey)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Selects catalog definitions derived from any key shown in the tree, whether or not that key
    ''' is currently granted.
    ''' </summary>
    Private Function PermissionV2DerivedDefinitions() As List(Of VelratoPermissionDefinition)
        Dim editorKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In PermissionTreeData.Rows
            For Each action In PermissionV2Actions
                Dim permissionKey = PermissionV2Key(row, action)
                If permissionKey <> String.Empty Then editorKeys.Add(permissionKey)
            Next
        Next
        Return SilaPermissionCatalog.All.Where(Function(item) item.DerivedFromKey <> String.Empty AndAlso
                                                              editorKeys.Contains(item.DerivedFromKey)).ToList()
    End Function

    ''' <summary>
    ''' A resource counts as a legacy bridge only if the catalog has definitions for it and every
    ''' one of them has BackfillVersion 1002. An unknown resource is never a bridge.
    ''' </summary>
    Private Shared Function IsLegacyBridgeResource(resourceKey As String) As Boolean
        Dim definitions = SilaPermissionCatalog.ResourceDefinitions(resourceKey)
        Return definitions.Count > 0 AndAlso definitions.All(Function(item) item.BackfillVersion = 1002)
    End Function

    ''' <summary>
    ''' Collects scopes only from non-page rows with a resource key that is not a legacy bridge.
    ''' When several rows share a resource, the last one wins. Resources from
    ''' FullGrantUnavailableScopeResources are then forced to All, overriding any row value.
    ''' </summary>
    Private Function CollectPermissionV2Scopes() As Dictionary(Of String, SilaPermissionDataScope)
        Dim result As New Dictionary(Of String, SilaPermissionDataScope)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In PermissionTreeData.Rows
            Dim resourceKey = Convert.ToString(row("ResourceKey")).Trim()
            If resourceKey <> String.Empty AndAlso Convert.ToInt32(row("ParentID")) <> 0 AndAlso
               Not IsLegacyBridgeResource(resourceKey) Then
                Dim uiScope = CInt(OBJ.ToDec(row("ScopeMode"), Nothing))
                ' Out-of-range values fall back to 1; for example, 0 or 5 becomes 1.
                If uiScope < 1 OrElse uiScope > 3 Then uiScope = 1
                result(resourceKey) = CType(uiScope, SilaPermissionDataScope)
            End If
        Next
        For Each fullKey In FullGrantUnavailableScopeResources()
            result(fullKey) = SilaPermissionDataScope.All
        Next
        Return result
    End Function

    ''' <summary>
    ''' Managed keys are every keyed action shown in the tree, regardless of its value, plus all
    ''' derived keys. This set marks which permissions the editor takes responsibility for.
    ''' </summary>
    Private Function CollectManagedPermissionV2Keys() As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In PermissionTreeData.Rows
            For Each action In PermissionV2Actions
                Dim permissionKey = PermissionV2Key(row, action)
                If permissionKey <> String.Empty Then result.Add(permissionKey)
            Next
        Next
        For Each derived In PermissionV2DerivedDefinitions()
            result.Add(derived.PermissionKey)
        Next
        Return result
    End Function
End Class
