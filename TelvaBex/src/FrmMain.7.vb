' Builds routes and authorization snapshots for workspace modules projected from the ribbon,
' resolves ribbon items by name and audits how completely the ribbon was projected.
' ApplyWorkspaceAuthorizationAndRoutes stamps a route on a module and on each of its commands,
' then creates an authorization snapshot whose per-command check is
' CanUseWorkspacePermissionCommand. That check resolves the name through FindWorkspaceRibbonItem
' and then asks WorkspaceCatalogItemAllowed. RefreshWorkspaceAuthorization rebuilds that snapshot
' only when a version string or the module's current snapshot no longer matches its memo entry.
' UpdateWorkspaceCatalogAudit compares the expected ribbon commands with the projected ones and
' stores missing commands, duplicate commands and duplicate module keys.
Imports DevExpress.XtraBars.Ribbon
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Sub ApplyWorkspaceAuthorizationAndRoutes(moduleDefinition As VelratoWorkspaceModuleDefinition)
        If moduleDefinition Is Nothing Then
            Return
        End If

        ' The module itself always routes to the module application under its own Key.
        moduleDefinition.Route = New SilaWorkspaceRouteDescriptor With {
            .TargetKind = SilaWorkspaceShortcutTargetKind.ModuleApplication,
            .ModuleKey = moduleDefinition.Key
        }

        Dim permissionProfile = SilaWorkspaceDashboardPermissionProfile.FromModule(moduleDefinition)
        ' Names from the permission profile, compared case-insensitively, decide which commands
        ' route to the module application; every other command routes to a document flow.
        Dim applicationCommandNames = New HashSet(Of String)(permissionProfile.PermissionCommandNames,
                                                              StringComparer.OrdinalIgnoreCase)

        ' When BarEsalHaraka exists, its name is also treated as an application command.
        If BarEsalHaraka IsNot Nothing Then
            applicationCommandNames.Add(BarEsalHaraka.Name)
        End If

        ' Groups that are Nothing or have no Commands are skipped, and so are commands that are
        ' Nothing.
        For Each command As VelratoWorkspaceCommandDefinition In moduleDefinition.Groups.
            Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
            SelectMany(Function(group) group.Commands).
            Where(Function(candidate) candidate IsNot Nothing)

            ' The source ribbon item's name wins over the command Key; a command whose SourceItem
            ' is named "barX" is matched as "barX" even if its Key differs.
            Dim commandName = If(command.SourceItem Is Nothing, command.Key, command.SourceItem.Name)
            ' The document type comes from DocumentInfo when present, else BaseDocumentType; the
            ' sheet ID is copied as is.
            command.Route = New SilaWorkspaceRouteDescriptor With {
                .TargetKind = If(applicationCommandNames.Contains(commandName),
                                 SilaWorkspaceShortcutTargetKind.ModuleApplication,
                                 SilaWorkspaceShortcutTargetKind.DocumentFlow),
                .ModuleKey = moduleDefinition.Key,
                .SourceCommandName = commandName,
                .DocumentType = If(command.DocumentInfo Is Nothing,
                                   command.BaseDocumentType,
                                   command.DocumentInfo.DocumentType),
                .SheetID = command.SheetID
            }
        Next

        ' The snapshot is created after all routes are assigned, with
        ' CanUseWorkspacePermissionCommand as the permission callback.
        moduleDefinition.Authorization =
            VelratoWorkspaceAuthorizationService.CreateSnapshot(moduleDefinition, AddressOf CanUseWorkspacePermissionCommand)
    End Sub

    Friend Function RefreshWorkspaceAuthorization(moduleDefinition As VelratoWorkspaceModuleDefinition) As SilaWorkspaceAuthorizationSnapshot
        If moduleDefinition Is Nothing Then
            ' A Nothing module gets no snapshot and no memo entry.
            Return Nothing
        End If
        ' The version joins three parts with "|"; for example, cache key "A", stamp 3 and identity
        ' "U" give "A|3|U", so a change in any part forces a rebuild.
        Dim authorizationVersion = VelratoSessionContext.Current.CacheKey & "|" &
            CStr(SilaPermissionEvaluator.InvalidationStamp) & "|" &
            VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        Dim cached As New KeyValuePair(Of String, SilaWorkspaceAuthorizationSnapshot)
        ' A hit also needs the module to still hold the memoized snapshot by reference, so if
        ' Authorization was reassigned elsewhere, for example by
        ' ApplyWorkspaceAuthorizationAndRoutes, the snapshot is rebuilt.
        If _workspaceAuthorizationMemo.TryGetValue(moduleDefinition, cached) AndAlso
           cached.Value IsNot Nothing AndAlso
           String.Equals(cached.Key, authorizationVersion, StringComparison.Ordinal) AndAlso
           ReferenceEquals(cached.Value, moduleDefinition.Authorization) Then
            Return cached.Value
        End If

        ' The flag returned here is passed back to EndLicensePermissionPass in Finally, so the
        ' pass is closed even if CreateSnapshot throws.
        Dim licensePassStarted As Boolean = BeginLicensePermissionPass()
        Try
            moduleDefinition.Authorization =
                VelratoWorkspaceAuthorizationService.CreateSnapshot(moduleDefinition, AddressOf CanUseWorkspacePermissionCommand)
        Finally
            EndLicensePermissionPass(licensePassStarted)
        End Try
        ' The memo entry pairs the version used for this build with the new snapshot; it is keyed
        ' by the module object.
        _workspaceAuthorizationMemo(moduleDefinition) =
            New KeyValuePair(Of String, SilaWorkspaceAuthorizationSnapshot)(
                authorizationVersion, moduleDefinition.Authorization)
        Return moduleDefinition.Authorization
    End Function

    Private Function CanUseWorkspacePermissionCommand(commandName As String) As Boolean
        ' A name with no ribbon item is denied without consulting WorkspaceCatalogItemAllowed.
        Dim ribbonItem = FindWorkspaceRibbonItem(commandName)
        Return ribbonItem IsNot Nothing AndAlso WorkspaceCatalogItemAllowed(ribbonItem, Nothing)
    End Function

    Friend Function FindWorkspaceRibbonItem(commandName As String) As DevExpress.XtraBars.BarItem
        ' A missing ribbon, a missing manager or a blank name all yield Nothing before the index
        ' is touched.
        If RibbonControl1 Is Nothing OrElse RibbonControl1.Manager Is Nothing OrElse
           String.IsNullOrWhiteSpace(commandName) Then
            Return Nothing
        End If
        Dim manager = RibbonControl1.Manager
        ' The name index is cached and rebuilt only when it is absent or the manager's item count
        ' differs from the count it was built from.
        If _workspaceRibbonItemIndex Is Nothing OrElse
           _workspaceRibbonItemIndexCount <> manager.Items.Count Then
            Dim index As New Dictionary(Of String, DevExpress.XtraBars.BarItem)(StringComparer.OrdinalIgnoreCase)
            For Each candidateItem As DevExpress.XtraBars.BarItem In manager.Items
                ' Unnamed items are left out, and when names repeat (ignoring case) the first item
                ' enumerated is kept.
                If candidateItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(candidateItem.Name) AndAlso
                   Not index.ContainsKey(candidateItem.Name) Then
                    index.Add(candidateItem.Name, candidateItem)
                End If
            Next
            _workspaceRibbonItemIndex = index
            _workspaceRibbonItemIndexCount = manager.Items.Count
        End If
        Dim item As DevExpress.XtraBars.BarItem = Nothing
        ' The name is trimmed before lookup, so " barX " finds the item named "barX".
        If _workspaceRibbonItemIndex.TryGetValue(commandName.Trim(), item) Then Return item
        Return Nothing
    End Function

    Private Sub UpdateWorkspaceCatalogAudit(sourcePages As IEnumerable(Of RibbonPage),
                                            modules As IEnumerable(Of VelratoWorkspaceModuleDefinition))
        ' Maps each expected projection key to the caption of the first ribbon command that
        ' produced it.
        Dim sourceDisplayNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each expected In EnumerateWorkspaceExpectedRibbonCommands(sourcePages)
            ' A command without a source item, or with a Nothing name, is checked as an empty
            ' name.
            Dim commandName = If(expected.SourceItem Is Nothing, String.Empty, If(expected.SourceItem.Name, String.Empty).Trim())
            ' Commands represented contextually are left out of the expected set, so they are
            ' never reported as missing.
            If Not WorkspaceCatalogCommandIsRepresentedContextually(commandName) Then
                Dim key = WorkspaceCatalogExpectedProjectionKey(expected)
                If Not sourceDisplayNames.ContainsKey(key) Then sourceDisplayNames.Add(key, expected.Caption)
            End If
        Next

        Dim projectedCommandCounts As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim moduleKeyCounts As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        ' A Nothing module list is treated as empty, and Nothing modules are skipped.
        For Each moduleDefinition In If(modules, Enumerable.Empty(Of VelratoWorkspaceModuleDefinition)())
            If moduleDefinition Is Nothing Then Continue For
            ' Keys are trimmed and compared ignoring case, so "Sales" and " sales " count as the
            ' same key twice; blank keys are not counted.
            Dim normalizedModule = If(moduleDefinition.Key, String.Empty).Trim()
            If normalizedModule.Length > 0 Then
                moduleKeyCounts(normalizedModule) =
                    If(moduleKeyCounts.ContainsKey(normalizedModule), moduleKeyCounts(normalizedModule) + 1, 1)
            End If
            For Each group In If(moduleDefinition.Groups, Enumerable.Empty(Of VelratoWorkspaceCommandGroupDefinition)()).
                Where(Function(candidateGroup) candidateGroup IsNot Nothing AndAlso candidateGroup.Commands IsNot Nothing)
                For Each command As VelratoWorkspaceCommandDefinition In If(group.Commands, Enumerable.Empty(Of VelratoWorkspaceCommandDefinition)()).
                    Where(Function(candidateCommand) candidateCommand IsNot Nothing)
                    ' The projected key combines the group's page name, source group name and
                    ' command, and is meant to match keys derived from the expected ribbon
                    ' commands.
                    Dim projectedKey = WorkspaceCatalogProjectionKey(
                        WorkspaceCatalogCommandGroupPageName(moduleDefinition, group),
                        group.SourceGroupName,
                        command)
                    projectedCommandCounts(projectedKey) = If(projectedCommandCounts.ContainsKey(projectedKey),
                                                              projectedCommandCounts(projectedKey) + 1,
                                                              1)
                Next
            Next
        Next

        Dim issues As New List(Of String)()
        ' An expected key is missing when no module produced the same projection key; issues are
        ' sorted by key.
        For Each missingCommand In sourceDisplayNames.OrderBy(
            Function(entry) entry.Key, StringComparer.OrdinalIgnoreCase)
            If Not projectedCommandCounts.ContainsKey(missingCommand.Key) Then
                issues.Add("أمر Ribbon غير ممثل في Workspace: " & missingCommand.Key &
                           " - " & missingCommand.Value)
            End If
        Next
        ' Any projected key seen more than once is reported with its count, e.g. "(2)".
        For Each duplicatedCommand In projectedCommandCounts.
            Where(Function(entry) entry.Value > 1).
            OrderBy(Function(entry) entry.Key, StringComparer.OrdinalIgnoreCase)
            issues.Add("أمر Workspace مكرر: " & duplicatedCommand.Key & " (" &
                       duplicatedCommand.Value.ToString() & ")")
        Next
        For Each duplicatedModule In moduleKeyCounts.
            Where(Function(entry) entry.Value > 1).
            OrderBy(Function(entry) entry.Key, StringComparer.OrdinalIgnoreCase)
            issues.Add("مفتاح تطبيق Workspace مكرر: " & duplicatedModule.Key)
        Next
        ' The result arrays come from the same dictionaries as the issues, but they are not
        ' sorted.
        _workspaceCatalogAuditResult = New VelratoWorkspaceRibbonProjectionAuditResult With {
            .MissingCommands = sourceDisplayNames.
                Where(Function(entry) Not projectedCommandCounts.ContainsKey(entry.Key)).
                Select(Function(entry) entry.Key & " - " & entry.Value).
                ToArray(),
            .DuplicateCommands = projectedCommandCounts.
                Where(Function(entry) entry.Value > 1).
                Select(Function(entry) entry.Key & " (" & entry.Value.ToString() & ")").
                ToArray(),
            .DuplicateModuleKeys = moduleKeyCounts.
                Where(Function(entry) entry.Value > 1).
                Select(Function(entry) entry.Key).
                ToArray()
        }
        _workspaceCatalogAuditIssues = issues.ToArray()
        ' Each issue is written to the performance trace, prefixed with the current session
        ' generation.
        For Each auditIssue In _workspaceCatalogAuditIssues
            SilaWorkspacePerformanceTrace.Write("catalog_audit", "Workspace",
                                                "generation=" & VelratoSessionContext.Current.Generation.ToString() & ";" & auditIssue)
        Next
    End Sub

    Private Sub AddWorkspaceCatalogPageModule(ByVal modules As List(Of VelratoWorkspaceModuleDefinition),
                                              ByVal moduleKey As String,
                                              ByVal category As String,
                                              ByVal page As RibbonPage,
                                              ByVal consumedGroups As HashSet(Of String),
                                              Optional ByVal excludedItems As HashSet(Of String) = Nothing,
                                              Optional ByVal extraItems As IEnumerable(Of DevExpress.XtraBars.BarItem) = Nothing)
        ' Nothing pages and pages that WorkspaceCatalogPageAvailable rejects add no module.
        If page Is Nothing OrElse Not WorkspaceCatalogPageAvailable(page) Then Return
        ' The page name is passed as the caption fallback, and the page's groups come from
        ' SilaWorkspaceDynamicRibbonManager; consumed groups, exclusions and extra items are
        ' forwarded unchanged.
        AddWorkspaceCatalogModule(modules, moduleKey, WorkspaceCatalogPageCaption(page, page.Name), category,
                                  Nothing, page, SilaWorkspaceDynamicRibbonManager.GetGroups(page),
                                  consumedGroups, excludedItems, extraItems, Nothing)
    End Sub

End Class
