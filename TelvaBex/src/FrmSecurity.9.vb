' Rebuilds the flat permission table into a tree of application, group, permission and action
' rows, using a workspace layout. ArrangePermissionV2WorkspaceTree copies the current rows, clears
' the live table and places each source row under display rows. It finds the owner of each row
' through a lookup built from the layout. If that fails, it asks
' PermissionV2CatalogApplicationOwner. NewPermissionV2DisplayRow creates every synthetic row and
' draws IDs from one shared counter, so the order of calls decides the IDs.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports System.IO
Imports System.Data.SqlClient
Imports SilaHelper
Imports ZaldaTor.Core
Imports DevExpress.DataAccess.Excel

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub ArrangePermissionV2WorkspaceTree(layout As List(Of VelratoWorkspaceModuleDefinition))
        PermissionWorkbenchLayout = layout
        CaptureWorkbenchIcons(layout)

        ' The rebuild reads from this copy because the live table is cleared further down. New
        ' display IDs start one past the largest existing ID, so they never collide with the IDs
        ' that cloned source rows keep; an empty table starts at 1.
        Dim table As DataTable = PermissionTreeData.Copy()
        Dim nextID As Integer = table.Rows _
            .Cast(Of DataRow)() _
            .Select(Function(row) CInt(row("ID"))) _
            .DefaultIfEmpty(0) _
            .Max() + 1
        ' Maps command keys, source group names and source page names to their module and group.
        ' The ContainsKey guards mean the first registration wins. A page name maps to the
        ' module's first group.
        Dim pageMap As New Dictionary(Of String, Tuple(Of VelratoWorkspaceModuleDefinition, VelratoWorkspaceCommandGroupDefinition))(StringComparer.OrdinalIgnoreCase)
        For Each item In layout
            For Each group In item.Groups
                For Each command As VelratoWorkspaceCommandDefinition In group.Commands
                    If Not pageMap.ContainsKey(command.Key) Then pageMap.Add(command.Key, Tuple.Create(item, group))
                Next
                If group.SourceGroup IsNot Nothing AndAlso Not pageMap.ContainsKey(group.SourceGroup.Name) Then
                    pageMap.Add(group.SourceGroup.Name, Tuple.Create(item, group))
                End If
            Next
            If item.Groups.Count > 0 AndAlso item.SourcePageName <> String.Empty AndAlso Not pageMap.ContainsKey(item.SourcePageName) Then
                pageMap.Add(item.SourcePageName, Tuple.Create(item, item.Groups(0)))
            End If
        Next
        PermissionTreeData.Rows.Clear()

        Dim operationGroups As New Dictionary(Of String, VelratoWorkspaceCommandGroupDefinition)(StringComparer.OrdinalIgnoreCase)
        Dim appDisplayRows As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
        Dim groupDisplayRows As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
        ' Keeps only rows that have a field name or at least one non-empty action key; all other
        ' rows are dropped from the rebuilt tree.
        Dim sourceRows = table.Rows _
            .Cast(Of DataRow)() _
            .Where(Function(row) Convert.ToString(row("FieldName")) <> String.Empty OrElse PermissionV2Actions.Any(Function(x) PermissionV2Key(row, x) <> String.Empty)) _
            .ToList()

        For Each row In sourceRows
            Dim fieldName As String = Convert.ToString(row("FieldName"))
            Dim resourceKey As String = Convert.ToString(row("ResourceKey"))
            Dim accessKey As String = PermissionV2Key(row, "Access")
            Dim permission As VelratoPermissionDefinition = SilaPermissionCatalog.Find(accessKey)
            ' Resolves the lookup name in order: the anchor of the field name, else the field name
            ' itself. A license permission name overrides both, and its anchor overrides that.
            ' Finally, fixed overrides apply; for example, resource key "archive.x" always becomes
            ' "BarArchiveCenter".
            Dim permissionName As String = PermissionV2OperationAnchor(fieldName)
            If permissionName = String.Empty Then permissionName = fieldName
            If permission IsNot Nothing AndAlso permission.LicensePermissionName <> String.Empty Then
                permissionName = permission.LicensePermissionName
            End If
            Dim operationAnchor As String = PermissionV2OperationAnchor(permissionName)
            If operationAnchor <> String.Empty Then permissionName = operationAnchor
            If resourceKey.StartsWith("archive.", StringComparison.OrdinalIgnoreCase) Then permissionName = "BarArchiveCenter"
            If resourceKey = "hospital.invoice" Then permissionName = "BarHospitalKhedma"

            Dim owner As Tuple(Of VelratoWorkspaceModuleDefinition, VelratoWorkspaceCommandGroupDefinition) = Nothing
            pageMap.TryGetValue(permissionName, owner)
            ' Falls back to the catalog when the layout lookup misses. Passing operationGroups
            ' means each module gets one shared synthetic group per rebuild. If this also returns
            ' Nothing, the row goes under the general application.
            If owner Is Nothing Then owner = PermissionV2CatalogApplicationOwner(layout, row, operationGroups)
            Dim appKey As String = If(owner Is Nothing, "general", owner.Item1.Key)
            Dim appCaption As String = If(owner Is Nothing, "صلاحيات عامة ومشتركة", owner.Item1.Caption)
            Dim appOrder As Integer = If(owner Is Nothing, 999999, owner.Item1.DisplayOrder)
            Dim appRow As DataRow = Nothing
            ' Each application row is created once per module key. Its SortOrder is replaced by
            ' the module's display order, so the general node, at 999999, sorts after modules with
            ' smaller orders.
            If Not appDisplayRows.TryGetValue(appKey, appRow) Then
                appRow = NewPermissionV2DisplayRow(nextID, 0, appCaption, "تطبيق", appKey)
                appRow("SortOrder") = appOrder
                appDisplayRows.Add(appKey, appRow)
            End If

            Dim groupKey As String = If(owner Is Nothing, "general", owner.Item2.Key)
            Dim groupCaption As String = If(owner Is Nothing, "صلاحيات التشغيل المشتركة", owner.Item2.Caption)
            If permissionName = "BarEsalQabd" AndAlso fieldName = "AllowChangeEsalKhazena" Then groupCaption = "الخزائن المشتركة للقبض والدفع"
            If fieldName.StartsWith("ChStore", StringComparison.OrdinalIgnoreCase) Then groupCaption = "المتجر الإلكتروني"
            If String.Equals(accessKey, "documents.confidential.access", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(accessKey, "documents.topsecret.access", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(accessKey, "documents.classification.change", StringComparison.OrdinalIgnoreCase) Then groupCaption = "سرية المستندات"
            If owner Is Nothing AndAlso row("ScopeTag").ToString() <> ScopeGeneral Then groupCaption = Convert.ToString(row("BaseCaption"))
            ' The key includes the caption, so the caption overrides above split one layout group
            ' into separate display nodes. For rows with no owner and a non-general ScopeTag, each
            ' distinct BaseCaption gets its own group.
            Dim groupDisplayKey As String = appKey & "|" & groupKey & "|" & groupCaption
            Dim groupRow As DataRow = Nothing
            If Not groupDisplayRows.TryGetValue(groupDisplayKey, groupRow) Then
                groupRow = NewPermissionV2DisplayRow(nextID, CInt(appRow("ID")), groupCaption, "مجموعة", appKey)
                groupRow("SortOrder") = If(owner Is Nothing, 0, owner.Item2.DisplayOrder)
                groupDisplayRows.Add(groupDisplayKey, groupRow)
            End If

            Dim newRow As DataRow = PermissionTreeData.NewRow()
            ' Clones the source values, including the original ID. Any action rows created below
            ' are parented to that ID.
            newRow.ItemArray = CType(row.ItemArray.Clone(), Object())
            newRow("ParentID") = groupRow("ID")
            newRow("ModuleKey") = appKey
            newRow("PermissionType") = If(accessKey <> String.Empty, "وظيفة", "صلاحية تشغيل")
            If resourceKey = String.Empty Then newRow("ScopeMode") = DBNull.Value
            Dim isRibbonPage As Boolean = fieldName.StartsWith("RibbonPage", StringComparison.OrdinalIgnoreCase)
            Dim ribbonOwners As List(Of VelratoWorkspaceModuleDefinition) = layout _
                .Where(Function(item) item.Groups.Any(Function(group) group.SourceGroup IsNot Nothing AndAlso String.Equals(group.SourceGroup.Name, fieldName, StringComparison.OrdinalIgnoreCase))) _
                .ToList()
            ' A ribbon page counts as shared only when more than one module uses it as a source
            ' group. With zero or one owner, it is treated as belonging to a single node.
            Dim sharedRibbonPage As Boolean = isRibbonPage AndAlso ribbonOwners.Count > 1
            If isRibbonPage AndAlso Not sharedRibbonPage Then
                ' An unshared ribbon page is merged into an existing display row instead of
                ' getting its own row. It goes into the application row when it is a container or
                ' is the module's source page, and into the group row otherwise. This happens only
                ' if that row has no field name or access key yet. A second page aimed at the same
                ' node falls through and becomes an ordinary row.
                Dim parentDisplayRow As DataRow = If((permission IsNot Nothing AndAlso permission.IsContainer) OrElse (owner IsNot Nothing AndAlso String.Equals(fieldName, owner.Item1.SourcePageName, StringComparison.OrdinalIgnoreCase)), appRow, groupRow)
                If Convert.ToString(parentDisplayRow("FieldName")) = String.Empty AndAlso PermissionV2Key(parentDisplayRow, "Access") = String.Empty Then
                    parentDisplayRow("FieldName") = fieldName
                    parentDisplayRow("AccessKey") = accessKey
                    parentDisplayRow("Allowed") = row("Allowed")
                    parentDisplayRow("Access") = row("Access")
                    parentDisplayRow("ScopeTag") = row("ScopeTag")
                    ' Skips the rest of the loop, so the new row is never added to the table.
                    Continue For
                End If
            End If
            If accessKey.StartsWith("module.", StringComparison.OrdinalIgnoreCase) Then
                newRow("BaseCaption") = "دخول " & Convert.ToString(newRow("BaseCaption"))
                newRow("Caption") = newRow("BaseCaption")
            End If
            If sharedRibbonPage Then
                newRow("BaseCaption") = "صفحة " & Convert.ToString(row("BaseCaption")) & " (مشتركة: " & String.Join("، ", ribbonOwners.Select(Function(item) item.Caption)) & ")"
                newRow("Caption") = newRow("BaseCaption")
                ' SortOrder -1 places the shared page ahead of its siblings under the default
                ' sort.
                newRow("SortOrder") = -1
            End If
            If owner IsNot Nothing Then
                Dim command = owner.Item2.Commands.FirstOrDefault(Function(item) String.Equals(item.Key, fieldName, StringComparison.OrdinalIgnoreCase))
                ' Takes the layout command's caption and item order only for resource-backed rows
                ' outside the archive and hospital.invoice overrides.
                If command IsNot Nothing AndAlso String.Equals(command.Key, fieldName, StringComparison.OrdinalIgnoreCase) AndAlso resourceKey <> String.Empty AndAlso Not resourceKey.StartsWith("archive.", StringComparison.OrdinalIgnoreCase) AndAlso resourceKey <> "hospital.invoice" Then
                    newRow("BaseCaption") = If(resourceKey = "receipts.reports", command.Caption & " (مشترك مع الدفع والتسويات)", command.Caption)
                    newRow("Caption") = newRow("BaseCaption")
                    newRow("SortOrder") = command.ItemOrder
                End If
            End If
            ' The row is added before its action children, which take their parent ID from it.
            PermissionTreeData.Rows.Add(newRow)
            ' Each non-Access action with a key becomes a child action row that carries that
            ' action's value. The action key and value are then cleared on the parent, so the
            ' value lives only on the child.
            For Each actionName In PermissionV2Actions.Where(Function(item) item <> "Access")
                Dim actionAccessKey As String = PermissionV2Key(row, actionName)
                If actionAccessKey <> String.Empty Then
                    Dim actionPermission As VelratoPermissionDefinition = SilaPermissionCatalog.Find(actionAccessKey)
                    Dim actionRow As DataRow = NewPermissionV2DisplayRow(nextID, CInt(newRow("ID")), If(actionPermission Is Nothing, actionName, actionPermission.Caption), "إجراء", appKey)
                    actionRow("AccessKey") = actionAccessKey
                    actionRow("Allowed") = row(actionName)
                    actionRow("Access") = row(actionName)
                    actionRow("ScopeTag") = row("ScopeTag")
                    newRow(actionName & "Key") = String.Empty
                    newRow(actionName) = DBNull.Value
                End If
            Next
            ' Rows backed only by a resource and not by an access key lose their FieldName after
            ' their actions have been split off.
            If accessKey = String.Empty AndAlso resourceKey <> String.Empty Then
                newRow("FieldName") = String.Empty
            End If
        Next
        ' Display rows default to SortOrder = their ID + 1, so ties keep creation order unless a
        ' layout order overrides it.
        PermissionTreeData.DefaultView.Sort = "SortOrder ASC, ID ASC"
    End Sub

    ''' <summary>
    ''' Uses the first action, in PermissionV2Actions order, whose key resolves in the permission
    ''' catalog. It returns Nothing unless that permission names a module, the module is in the app
    ''' catalog, and the layout contains a module with the same key. Callers share operationGroups
    ''' so that one synthetic operations group, sorted at 100000, is reused per module.
    ''' </summary>
    Private Function PermissionV2CatalogApplicationOwner(layout As List(Of VelratoWorkspaceModuleDefinition), row As DataRow, operationGroups As Dictionary(Of String, VelratoWorkspaceCommandGroupDefinition)) As Tuple(Of VelratoWorkspaceModuleDefinition, VelratoWorkspaceCommandGroupDefinition)
        Dim permission As VelratoPermissionDefinition = Nothing
        For Each actionName In PermissionV2Actions
            permission = SilaPermissionCatalog.Find(PermissionV2Key(row, actionName))
            If permission IsNot Nothing Then Exit For
        Next
        If permission Is Nothing OrElse String.IsNullOrWhiteSpace(permission.ModuleKey) Then Return Nothing
        Dim app As VelratoAppDefinition = VelratoAppCatalog.Find(permission.ModuleKey)
        If app Is Nothing Then Return Nothing
        Dim item As VelratoWorkspaceModuleDefinition = layout.FirstOrDefault(Function(x) String.Equals(x.Key, app.Key, StringComparison.OrdinalIgnoreCase))
        If item Is Nothing Then Return Nothing
        Dim group As VelratoWorkspaceCommandGroupDefinition = Nothing
        If Not operationGroups.TryGetValue(item.Key, group) Then
            group = New VelratoWorkspaceCommandGroupDefinition With {.Key = "catalog-operations", .Caption = "صلاحيات التشغيل", .DisplayOrder = 100000}
            operationGroups.Add(item.Key, group)
        End If
        Return Tuple.Create(item, group)
    End Function

    ''' <summary>
    ''' nextID is ByRef so that every caller advances the same counter. The row is added to the
    ''' table immediately, starts with empty keys, general scope and no access, and its SortOrder is
    ''' the already-incremented counter.
    ''' </summary>
    Private Function NewPermissionV2DisplayRow(ByRef nextID As Integer, parentID As Integer, caption As String, kind As String, moduleKey As String) As DataRow
        Dim row As DataRow = PermissionTreeData.NewRow()
        row("ID") = nextID
        nextID += 1
        row("ParentID") = parentID
        row("Caption") = caption
        row("BaseCaption") = caption
        row("PermissionType") = kind
        row("ModuleKey") = moduleKey
        row("FieldName") = String.Empty
        row("ResourceKey") = String.Empty
        row("ScopeTag") = ScopeGeneral
        row("ScopeMode") = DBNull.Value
        row("Allowed") = False
        row("Access") = False
        row("SortOrder") = nextID
        PermissionTreeData.Rows.Add(row)
        Return row
    End Function
End Class
