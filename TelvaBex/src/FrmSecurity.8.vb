' Builds the security form's permission tree as a DataTable bound to TreeListPermissions, with one
' Boolean cell and one key cell per action. Catalog definitions become module rows at the root,
' with resource rows under them. Ribbon pages, groups and buttons, programmatic permissions and
' workspace commands are then added as compatibility rows, but only where their field is not
' already in PermissionFieldNames. Call order matters: columns are configured and both field-name
' sets are cleared first, and the catalog pass runs before any compatibility pass. Each new row
' takes the next value of a shared nextID counter, so IDs stay unique across all passes.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraEditors.Controls
Imports System.Text.RegularExpressions
Imports DevExpress.Utils
Imports DevExpress.XtraBars

Partial Public Class FrmSecurity
    Inherits XtraForm

#Region "Variables"

    ''' <summary>
    ''' Rebuilds the whole tree from scratch: a new table replaces PermissionTreeData, so rows from
    ''' an earlier build are dropped rather than merged.
    ''' </summary>
    Private Sub BuildSecurityPermissionTreeV2()
        PermissionTreeV2Mode = True
        PermissionTreeData = New DataTable

        PermissionTreeData.Columns.Add("ID", GetType(Integer))
        PermissionTreeData.Columns.Add("ParentID", GetType(Integer))
        PermissionTreeData.Columns.Add("FieldName", GetType(String))
        PermissionTreeData.Columns.Add("Caption", GetType(String))
        PermissionTreeData.Columns.Add("BaseCaption", GetType(String))
        PermissionTreeData.Columns.Add("PermissionType", GetType(String))
        PermissionTreeData.Columns.Add("Allowed", GetType(Boolean))
        PermissionTreeData.Columns.Add("SortOrder", GetType(Integer))
        PermissionTreeData.Columns.Add("ScopeTag", GetType(String))
        PermissionTreeData.Columns.Add("ResourceKey", GetType(String))
        PermissionTreeData.Columns.Add("ScopeMode", GetType(Integer))
        PermissionTreeData.Columns.Add("ModuleKey", GetType(String))
        ' Each action gets a Boolean column plus an "<action>Key" column for its permission key.
        ' Module rows write "Access" and "AccessKey" directly, so PermissionV2Actions must contain
        ' "Access" or the row indexer throws ArgumentException.
        For Each actionName In PermissionV2Actions
            If Not PermissionTreeData.Columns.Contains(actionName) Then
                PermissionTreeData.Columns.Add(actionName, GetType(Boolean))
            End If
            PermissionTreeData.Columns.Add(actionName & "Key", GetType(String))
        Next

        ' PermissionV2LegacyFieldNeeded checks PermissionFieldNames, so leftovers from a previous
        ' build would wrongly hide compatibility rows.
        PermissionFieldNames.Clear()
        KnownPermissionFieldNames.Clear()
        ConfigurePermissionV2Columns()

        ' IDs start at 1 because ParentID 0 marks a root row.
        Dim nextID As Integer = 1
        Dim sortedDefinitions = SilaPermissionCatalog.All.OrderBy(Function(item) item.SortOrder).ToList()
        ' Container entries are dropped here. Only entries whose scope is allowed and whose
        ' license permission is available can produce rows.
        Dim visibleV2Definitions = sortedDefinitions _
            .Where(Function(item) Not item.IsContainer AndAlso
                    PermissionScopeAllowed(item.ScopeTag) AndAlso
                    VelratoModuleAccessService.PermissionAvailable(item.LicensePermissionName)) _
            .ToList()
        ' Holds domain keys already attached to a module row, compared case-insensitively. When
        ' two modules share a domain, only the first module row gets its FieldName and AccessKey.
        Dim addedModuleDomains = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each moduleDefinition In SilaPermissionCatalog.ModulePresentations.OrderBy(Function(item) item.DisplayOrder)
            Dim moduleRows = visibleV2Definitions.Where(Function(item) PermissionBelongsToModule(item, moduleDefinition)).ToList()
            ' A module with no visible definitions gets no row at all, and it uses up no ID.
            If moduleRows.Count = 0 Then Continue For

            Dim moduleID As Integer = nextID
            nextID += 1

            Dim moduleDomainKeys = moduleRows.Select(Function(item) item.DomainKey).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
            ' Picks the module's representative definition. The module base entry wins; otherwise,
            ' if every module row shares one domain (for example "Sales" and "sales" count as
            ' one), the first sorted definition in that domain is used. With two distinct domains
            ' and no base entry, repDef stays Nothing and the module row gets empty FieldName and
            ' AccessKey.
            Dim repDef = sortedDefinitions.FirstOrDefault(Function(item) PermissionIsModuleBase(item, moduleDefinition))
            If repDef Is Nothing AndAlso moduleDomainKeys.Count = 1 Then
                repDef = sortedDefinitions.FirstOrDefault(Function(item) String.Equals(item.DomainKey, moduleDomainKeys.Single(), StringComparison.OrdinalIgnoreCase))
            End If
            ' Because of AndAlso, Add runs only when repDef exists, and it returns False for a
            ' domain already seen, which keeps later modules from repeating it.
            Dim firstModuleDomainOccurrence As Boolean = repDef IsNot Nothing AndAlso addedModuleDomains.Add(repDef.DomainKey)

            Dim moduleRow = PermissionTreeData.NewRow()
            moduleRow("ID") = moduleID
            moduleRow("ParentID") = 0
            moduleRow("FieldName") = If(firstModuleDomainOccurrence, FirstLegacyField(repDef), String.Empty)
            moduleRow("Caption") = moduleDefinition.Caption
            moduleRow("BaseCaption") = moduleDefinition.Caption
            moduleRow("PermissionType") = "موديول"
            moduleRow("Allowed") = False
            moduleRow("Access") = False
            moduleRow("AccessKey") = If(firstModuleDomainOccurrence, repDef.PermissionKey, String.Empty)
            moduleRow("SortOrder") = moduleDefinition.DisplayOrder
            ' ScopeTag comes from the module's first row in SortOrder.
            moduleRow("ScopeTag") = moduleRows(0).ScopeTag
            moduleRow("ResourceKey") = String.Empty
            ' Module rows keep ScopeMode null, so the scope editor shows nothing for them.
            ' Resource rows below start at value 1, the first scope editor item.
            moduleRow("ScopeMode") = DBNull.Value
            moduleRow("ModuleKey") = moduleDefinition.Key
            PermissionTreeData.Rows.Add(moduleRow)

            If firstModuleDomainOccurrence Then RememberPermissionV2LegacyFields(repDef)

            ' Resources are grouped by ResourceKey ignoring case and ordered by their smallest
            ' SortOrder. A group with orders 5 and 20 comes before a group whose lowest order is
            ' 10.
            For Each resourceGroup In moduleRows.GroupBy(Function(item) item.ResourceKey, StringComparer.OrdinalIgnoreCase).OrderBy(Function(group) group.Min(Function(item) item.SortOrder))
                Dim resourceID As Integer = nextID
                nextID += 1
                Dim groupedDefinitions = resourceGroup.OrderBy(Function(item) item.SortOrder).ToList()
                ' The resource row's FieldName comes from its Access definition when there is one.
                ' Otherwise it comes from the group's lowest-SortOrder definition.
                Dim representative = groupedDefinitions.FirstOrDefault(Function(item) String.Equals(item.ActionName, "Access", StringComparison.OrdinalIgnoreCase))

                Dim resourceRow = PermissionTreeData.NewRow()
                resourceRow("ID") = resourceID
                resourceRow("ParentID") = moduleID
                resourceRow("FieldName") = FirstLegacyField(If(representative, groupedDefinitions(0)))
                resourceRow("Caption") = PermissionV2ResourceCaption(resourceGroup.Key, groupedDefinitions)
                resourceRow("BaseCaption") = resourceRow("Caption")
                resourceRow("PermissionType") = "وظيفة"
                resourceRow("Allowed") = False
                resourceRow("SortOrder") = groupedDefinitions.Min(Function(item) item.SortOrder)
                resourceRow("ScopeTag") = groupedDefinitions(0).ScopeTag
                resourceRow("ResourceKey") = resourceGroup.Key
                resourceRow("ScopeMode") = 1
                resourceRow("ModuleKey") = moduleDefinition.Key

                For Each item In groupedDefinitions
                    ' An action that normalizes to an empty name is skipped completely, and its
                    ' legacy fields are not remembered.
                    Dim actionName As String = NormalizePermissionV2Action(item.ActionName)
                    If actionName = String.Empty Then Continue For

                    ' Hidden actions and hidden order-workflow actions get no cell on the row.
                    ' Their legacy fields are still passed to RememberPermissionV2LegacyFields,
                    ' just like visible ones.
                    If item.Hidden OrElse OrderWorkflowActionHidden(item) Then
                        RememberPermissionV2LegacyFields(item)
                        Continue For
                    End If

                    ' The normalized name must be one of the columns added above; DataRow throws
                    ' ArgumentException for an unknown column.
                    resourceRow(actionName) = False
                    resourceRow(actionName & "Key") = item.PermissionKey
                    If actionName = "Access" Then resourceRow("Allowed") = False
                    RememberPermissionV2LegacyFields(item)
                Next

                PermissionTreeData.Rows.Add(resourceRow)
            Next
        Next

        ' nextID is passed ByRef, so compatibility rows keep numbering on from the catalog rows
        ' without ID collisions.
        AddPermissionV2LegacyCompatibility(nextID)

        ' A temporary FrmMain only supplies the workspace layout and is disposed afterwards.
        ' Commands whose field is still needed become root-level compatibility rows.
        Using mainForm = New FrmMain()
            Dim workspaceModules = mainForm.GetWorkspacePermissionLayout()
            For Each command As VelratoWorkspaceCommandDefinition In workspaceModules.
                SelectMany(Function(moduleDefinition) moduleDefinition.Groups).
                SelectMany(Function(group) group.Commands)
                Dim commandScope = RibbonPermissionScope(command.Key)
                If PermissionV2LegacyFieldNeeded(command.Key, commandScope) Then
                    Dim commandID = AddPermissionRow(nextID, 0, command.Key, command.Caption, "أمر", False, commandScope)
                    SetPermissionV2CompatibilityRow(commandID)
                End If
            Next
            ArrangePermissionV2WorkspaceTree(workspaceModules)
        End Using
        ' Key and parent field names are set before DataSource so the tree builds its hierarchy
        ' from ID and ParentID when binding.
        TreeListPermissions.KeyFieldName = "ID"
        TreeListPermissions.ParentFieldName = "ParentID"
        TreeListPermissions.DataSource = PermissionTreeData
        UpdatePermissionV2Counters()

        CollapsePermissionTree()
    End Sub

    ''' <summary>
    ''' Reuses an open FrmMain when there is one. Otherwise it creates one, and ownsMainForm makes
    ''' the Finally block dispose only a form this method created, never the running main form.
    ''' </summary>
    Private Sub AddPermissionV2LegacyCompatibility(ByRef nextID As Integer)
        Dim ownsMainForm As Boolean = False
        Dim ribbonForm = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
        If ribbonForm Is Nothing Then
            ribbonForm = New FrmMain()
            ownsMainForm = True
        End If

        ' The root row is created up front so children have a parent ID. It is removed at the end
        ' if nothing was attached to it.
        Dim compatibilityRootId = AddPermissionRow(nextID, 0, String.Empty, "صلاحيات إضافية متوافقة", "توافق", True, "General")
        SetPermissionV2CompatibilityRow(compatibilityRootId)
        Try
            For Each page In GetRibbonPages(ribbonForm.RibbonControl1)
                Dim groupsNeedingLegacy = page.Groups.
                    Cast(Of RibbonPageGroup)().
                    Where(Function(group) PermissionV2RibbonGroupHasMissingFields(group)).
                    ToList()
                ' A page row is added when the page's own field is needed or when any of its
                ' groups needs one. When only its children need one, its FieldName is left empty.
                Dim pageNeedsLegacy = PermissionV2LegacyFieldNeeded(page.Name, RibbonPermissionScope(page.Name))
                If pageNeedsLegacy OrElse groupsNeedingLegacy.Count <> 0 Then
                    Dim compatibilityPageId = AddPermissionRow(nextID, compatibilityRootId, If(pageNeedsLegacy, page.Name, String.Empty), page.Text,
                                                    "صفحة متوافقة", False, RibbonPermissionScope(page.Name))
                    SetPermissionV2CompatibilityRow(compatibilityPageId)
                    For Each group In groupsNeedingLegacy
                        Dim groupNeedsLegacy = PermissionV2LegacyFieldNeeded(group.Name, RibbonPermissionScope(group.Name))
                        ' Only BarButtonItem links count; other item types become Nothing through
                        ' TryCast and are filtered out.
                        Dim buttonsNeedingLegacy = group.ItemLinks.
                        Cast(Of DevExpress.XtraBars.BarItemLink)().
                        Select(Function(link) TryCast(link.Item, BarButtonItem)).
                        Where(Function(item) item IsNot Nothing AndAlso PermissionV2LegacyFieldNeeded(item.Name, RibbonPermissionScope(item.Name))).
                        ToList()
                        ' This repeats the test in PermissionV2RibbonGroupHasMissingFields, so
                        ' each group that passed that filter gets a row here.
                        If groupNeedsLegacy OrElse buttonsNeedingLegacy.Count <> 0 Then
                            Dim compatibilityGroupId = AddPermissionRow(nextID, compatibilityPageId, If(groupNeedsLegacy, group.Name, String.Empty), group.Text,
                                                            "مجموعة متوافقة", False, RibbonPermissionScope(group.Name))
                            SetPermissionV2CompatibilityRow(compatibilityGroupId)
                            For Each button In buttonsNeedingLegacy
                                Dim compatibilityCommandId = AddPermissionRow(nextID, compatibilityGroupId, button.Name, button.Caption,
                                                                    "أمر متوافق", False, RibbonPermissionScope(button.Name))
                                SetPermissionV2CompatibilityRow(compatibilityCommandId)
                            Next
                        End If
                    Next
                End If
            Next

            ' Programmatic fields are matched to their group by both ScopeTag and GroupKey. Unlike
            ' ribbon items, every matching field is added without a PermissionV2LegacyFieldNeeded
            ' check.
            For Each group In ProgrammaticPermissionGroups()
                Dim groupFields = ProgrammaticPermissionDefinitions().
                    Where(Function(item) item.ScopeTag = group.ScopeTag AndAlso item.GroupKey = group.GroupKey).
                    ToList()
                If groupFields.Count <> 0 Then
                    Dim compatibilityProgrammaticGroupId = AddPermissionRow(nextID, compatibilityRootId, String.Empty, group.Caption,
                                                                "تشغيل متوافق", False, group.ScopeTag)
                    SetPermissionV2CompatibilityRow(compatibilityProgrammaticGroupId)
                    For Each item In groupFields
                        Dim compatibilityProgrammaticPermissionId = AddPermissionRow(nextID, compatibilityProgrammaticGroupId, item.FieldName, item.Caption,
                                                                           "تشغيل متوافق", False, item.ScopeTag)
                        SetPermissionV2CompatibilityRow(compatibilityProgrammaticPermissionId)
                    Next
                End If
            Next
        Finally
            If ownsMainForm Then ribbonForm.Dispose()
        End Try

        ' The filter is a numeric DataTable expression on ParentID. A root with zero children, for
        ' example when nothing is missing, is removed so no empty "additional" node remains.
        Dim compatibilityRoot = FindPermissionDataRow(compatibilityRootId)
        If compatibilityRoot IsNot Nothing AndAlso
           PermissionTreeData.Select("ParentID=" & compatibilityRootId).Length = 0 Then
            PermissionTreeData.Rows.Remove(compatibilityRoot)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the group's own name needs a legacy row or when any of its button items
    ''' does. A Nothing group returns False.
    ''' </summary>
    Private Function PermissionV2RibbonGroupHasMissingFields(group As RibbonPageGroup) As Boolean
        If group Is Nothing Then Return False
        If PermissionV2LegacyFieldNeeded(group.Name, RibbonPermissionScope(group.Name)) Then Return True
        Return group.ItemLinks.
            Cast(Of DevExpress.XtraBars.BarItemLink)().
            Select(Function(link) TryCast(link.Item, BarButtonItem)).
            Any(Function(item) item IsNot Nothing AndAlso
                PermissionV2LegacyFieldNeeded(item.Name, RibbonPermissionScope(item.Name)))
    End Function

    ''' <summary>
    ''' Blank names, excluded ribbon fields and names already in PermissionFieldNames all return
    ''' False. Otherwise the field must be both visible for the scope and licensed. A button whose
    ''' Name is already in PermissionFieldNames therefore never gets a duplicate compatibility row.
    ''' </summary>
    Private Function PermissionV2LegacyFieldNeeded(fieldName As String, scopeTag As String) As Boolean
        If String.IsNullOrWhiteSpace(fieldName) Then Return False
        If ExcludedRibbonPermissionFields.Contains(fieldName) Then Return False
        If PermissionFieldNames.Contains(fieldName) Then Return False
        Return PermissionVisible(fieldName, scopeTag) AndAlso
               VelratoModuleAccessService.PermissionAvailable(fieldName)
    End Function

    ''' <summary>
    ''' Non-positive IDs and IDs with no matching row are ignored.
    ''' </summary>
    Private Sub SetPermissionV2CompatibilityRow(rowID As Integer)
        If rowID <= 0 Then Exit Sub
        Dim row As DataRow = FindPermissionDataRow(rowID)
        If row Is Nothing Then Exit Sub

        ' Every compatibility row is tagged with ModuleKey "additional" and no resource or scope.
        ' Only a non-blank, trimmed FieldName is recorded in KnownPermissionFieldNames.
        row("BaseCaption") = row("Caption")
        row("ResourceKey") = String.Empty
        row("ScopeMode") = DBNull.Value
        Dim fieldName As String = Convert.ToString(row("FieldName")).Trim()
        row("ModuleKey") = "additional"
        If fieldName = String.Empty Then Exit Sub
        KnownPermissionFieldNames.Add(fieldName)
    End Sub

    ''' <summary>
    ''' Rebuilds the tree columns inside BeginUpdate and EndUpdate. The Finally block ensures the
    ''' tree leaves update mode even if configuring a column throws.
    ''' </summary>
    Private Sub ConfigurePermissionV2Columns()
        TreeListPermissions.BeginUpdate()
        Try
            TreeListPermissions.Columns.Clear()
            PermissionV2BooleanColumns.Clear()

            colPermissionCaption = New TreeListColumn()
            colPermissionAllowed = New TreeListColumn()
            colPermissionType = New TreeListColumn()
            colPermissionFieldName = New TreeListColumn()
            TreeListPermissions.Columns.AddRange(New TreeListColumn() {colPermissionCaption, colPermissionAllowed, colPermissionType, colPermissionFieldName})

            colPermissionCaption.Caption = "القسم / الوظيفة / الصلاحية"
            colPermissionCaption.FieldName = "Caption"
            colPermissionCaption.Visible = True
            colPermissionCaption.Width = 250
            colPermissionCaption.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
            colPermissionCaption.VisibleIndex = 0
            SilaGridAlignment.CenterColumn(colPermissionCaption)

            colPermissionAllowed.Caption = "السماح"
            colPermissionAllowed.FieldName = "Allowed"
            colPermissionAllowed.ColumnEdit = RepositoryPermissionCheck
            colPermissionAllowed.Visible = True
            colPermissionAllowed.Width = 76
            colPermissionAllowed.OptionsColumn.FixedWidth = True
            colPermissionAllowed.VisibleIndex = 1
            ' Registers colPermissionAllowed as the column for the Access action in
            ' PermissionV2BooleanColumns.
            PermissionV2BooleanColumns("Access") = colPermissionAllowed
            SilaGridAlignment.CenterColumn(colPermissionAllowed)

            colPermissionType.Name = "colPermissionType"
            colPermissionType.FieldName = "NodeType"
            colPermissionType.Visible = False
            colPermissionFieldName.Name = "colPermissionFieldName"
            colPermissionFieldName.FieldName = "FieldName"
            colPermissionFieldName.Visible = False

            ' Scope values 1 to 3 are the values stored in the ScopeMode column; resource rows
            ' start at 1.
            PermissionV2ScopeEditor = New RepositoryItemImageComboBox()
            PermissionV2ScopeEditor.Items.Add(New ImageComboBoxItem("مستنداتي", 1))
            PermissionV2ScopeEditor.Items.Add(New ImageComboBoxItem("نطاقات عملي المخصصة", 2))
            PermissionV2ScopeEditor.Items.Add(New ImageComboBoxItem("كل المستندات", 3))
            ' Adding the editor to the tree's RepositoryItems lets PermissionV2ScopeColumn use it
            ' as its ColumnEdit.
            TreeListPermissions.RepositoryItems.Add(PermissionV2ScopeEditor)

            PermissionV2ScopeColumn = New TreeListColumn() With {
                .Name = "colPermissionV2Scope",
                .Caption = "نطاق العرض",
                .FieldName = "ScopeMode",
                .ColumnEdit = PermissionV2ScopeEditor,
                .Width = 200
            }
            PermissionV2ScopeColumn.OptionsColumn.FixedWidth = True
            TreeListPermissions.Columns.Add(PermissionV2ScopeColumn)
            ' Visibility and VisibleIndex are set after the column joins the collection, which
            ' places the scope column third, after the Allowed column.
            PermissionV2ScopeColumn.Visible = True
            PermissionV2ScopeColumn.VisibleIndex = 2
            SilaGridAlignment.CenterColumn(PermissionV2ScopeColumn)

            colPermissionType.Visible = False
            colPermissionFieldName.Visible = False

            TreeListPermissions.OptionsView.AutoWidth = True
            ' MouseDown opens the editor on the first click, so a check box or scope combo reacts
            ' without a separate activating click.
            TreeListPermissions.OptionsBehavior.EditorShowMode = TreeListEditorShowMode.MouseDown
        Finally
            TreeListPermissions.EndUpdate()
        End Try
    End Sub

#End Region
End Class
