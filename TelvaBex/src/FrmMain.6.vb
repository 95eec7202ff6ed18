' Builds the workspace module catalog from the main form's ribbon. BuildWorkspaceRibbonCatalog
' declares fixed modules for known pages and groups, turns leftover groups and unlisted pages into
' modules of their own, then runs a fixed sequence of passes before filtering by activity and
' authorization. EnsureWorkspaceCatalogCoverage compares each expected ribbon command with
' projection keys of the commands already placed. It inserts any missing command into the module
' that owns its page or group, creating a module when none does. FindWorkspaceCatalogCoverageOwner
' supplies that owner lookup, and WorkspaceCatalogCommandIsRepresentedContextually names the one
' command the coverage pass leaves out.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Partial Public Class FrmMain
    Inherits RibbonForm

    ''' <summary>
    ''' True only for a non-blank key that matches BarEsalHaraka's name, ignoring case. When
    ''' BarEsalHaraka is Nothing, no key matches and nothing is excluded from coverage.
    ''' </summary>
    Private Function WorkspaceCatalogCommandIsRepresentedContextually(commandKey As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(commandKey) _
            AndAlso BarEsalHaraka IsNot Nothing _
            AndAlso String.Equals(commandKey, BarEsalHaraka.Name, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds module definitions in a set order. Fixed modules come first, then leftover groups and
    ''' extra pages, then the post-processing passes. In layout-only mode the full list comes back
    ''' sorted; otherwise the result is filtered by commands, activity and authorization.
    ''' </summary>
    Private Function BuildWorkspaceRibbonCatalog() As List(Of VelratoWorkspaceModuleDefinition)
        Dim modules As New List(Of VelratoWorkspaceModuleDefinition)()
        ' Discovered once and reused by the extra-pages loop, the tools module, the coverage pass
        ' and the audit, so all of them work from the same page set.
        Dim sourcePages As List(Of RibbonPage) = DiscoverWorkspaceCatalogPages()
        ' Names of the pages handled explicitly below. The extra-pages loop uses this set so it
        ' does not build a second module for any of those pages.
        Dim workspacePageNames = New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
        ' Shared across every AddWorkspaceCatalogModule call. The leftover-group loops skip any
        ' group name found here, so a group claimed by an earlier module is not turned into its
        ' own module.
        Dim globalGroupNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Collects item names for AddWorkspaceCatalogToolsModule at the end, ignoring case.
        Dim catalogToolItemNames As New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)

        AddWorkspaceCatalogModule(modules, SalesModuleType, WorkspaceCatalogGroupCaption(RibbonPageGroup_Pay, BarFatoraPay.Caption), "التشغيل", BarFatoraPay, Nothing, New RibbonPageGroup() {RibbonPageGroup_Pay, RibbonPageGroup_Marble}, globalGroupNames, Nothing, Nothing, RibbonPageFatora)
        AddWorkspaceCatalogModule(modules, PurchasesModuleType, WorkspaceCatalogGroupCaption(RibbonPageGroup_Shra, BarFatoraShra.Caption), "التشغيل", BarFatoraShra, Nothing, New RibbonPageGroup() {RibbonPageGroup_Shra}, globalGroupNames, Nothing, Nothing, RibbonPageFatora)
        Dim stockDocumentsGroup = FindWorkspaceStockDocumentsGroup()
        AddWorkspaceCatalogModule(modules, "StockDocuments", WorkspaceCatalogGroupCaption(stockDocumentsGroup, "المستندات المخزنية"), "التشغيل", BarFatoraStore, Nothing, New RibbonPageGroup() {stockDocumentsGroup}, globalGroupNames, Nothing, Nothing, RibbonPageFatora)
        AddWorkspaceCatalogModule(modules, InventoryModuleType, WorkspaceCatalogPageCaption(RibbonPageAlmakhzon, BarItem.Caption), "التشغيل", BarItem, RibbonPageAlmakhzon, SilaWorkspaceDynamicRibbonManager.GetGroups(RibbonPageAlmakhzon), globalGroupNames, Nothing, New DevExpress.XtraBars.BarItem() {BarFatoraSarf, BarFatoraEstelam, BarFatoraHaraka}, RibbonPageAlmakhzon)
        AddWorkspaceCatalogModule(modules, "Collections", WorkspaceCatalogGroupCaption(RibbonPageGroup_Esal, BarEsalQabd.Caption), "المالية", BarEsalQabd, Nothing, New RibbonPageGroup() {RibbonPageGroup_Esal}, globalGroupNames, Nothing, Nothing, RibbonPageAlEsalat)
        AddWorkspaceCatalogModule(modules, PaymentsModuleType, WorkspaceCatalogGroupCaption(RibbonPageGroup_EsalPayments, BarEsalSarf.Caption), "المالية", BarEsalSarf, Nothing, New RibbonPageGroup() {RibbonPageGroup_EsalPayments}, globalGroupNames, Nothing, Nothing, RibbonPageAlEsalat)
        AddWorkspaceCatalogModule(modules, SettlementsModuleType, WorkspaceCatalogGroupCaption(RibbonPageGroup_EsalSettlements, BarEsalTahweel.Caption), "المالية", BarEsalTahweel, Nothing, New RibbonPageGroup() {RibbonPageGroup_EsalSettlements, RibbonPageGroup_FinancialVouchers}, globalGroupNames, Nothing, Nothing, RibbonPageAlEsalat)
        AddWorkspaceCatalogModule(modules, "ForeignCurrency", WorkspaceCatalogGroupCaption(RibbonPageGroup_Curr, "إدارة العملات الأجنبية"), "المالية", BarCurrencyEsalShra, Nothing, New RibbonPageGroup() {RibbonPageGroup_Curr}, globalGroupNames, Nothing, New DevExpress.XtraBars.BarItem() {BarCurrencySarf}, RibbonPageAlEsalat)
        catalogToolItemNames.Add(BarCurrencySarf.Name)
        catalogToolItemNames.Add(BarAccountTransactions.Name)
        ' Adding the reports group by hand makes the loop below skip it, so it never becomes a
        ' stand-alone module.
        globalGroupNames.Add(RibbonPageGroup_EsalReports.Name)
        ' Each remaining receipts-page group not yet in globalGroupNames becomes its own module
        ' keyed by the group's name, with its first usable item as the entry command.
        For Each group As RibbonPageGroup In RibbonPageAlEsalat.Groups
            If group Is Nothing OrElse globalGroupNames.Contains(group.Name) Then
                Continue For
            End If

            AddWorkspaceCatalogModule(modules, group.Name, WorkspaceCatalogGroupCaption(group, RibbonPageAlEsalat.Text), "المالية", WorkspaceCatalogFirstUsableItem(group), RibbonPageAlEsalat, New RibbonPageGroup() {group}, globalGroupNames, Nothing, Nothing, Nothing)
        Next
        AddWorkspaceCatalogPageModule(modules, "AccountCards", "المالية", RibbonPageCards, globalGroupNames, Nothing, Nothing)

        ' Projects and Branches get their own modules only when the accounting page is available.
        ' The Accounting module below then filters these two groups out of its group list.
        If WorkspaceCatalogPageAvailable(RibbonPageHesabat) Then
            AddWorkspaceCatalogModule(modules, "Projects", WorkspaceCatalogGroupCaption(RibbonPageGroup_Projects, "المشاريع"), "التشغيل", BarProject, Nothing, New RibbonPageGroup() {RibbonPageGroup_Projects}, globalGroupNames, Nothing, Nothing, RibbonPageHesabat)
            AddWorkspaceCatalogModule(modules, "Branches", WorkspaceCatalogGroupCaption(RibbonPageGroup_Branches, "الفروع"), "الإدارة", BarBranch, Nothing, New RibbonPageGroup() {RibbonPageGroup_Branches}, globalGroupNames, Nothing, New DevExpress.XtraBars.BarItem() {BarBranch}, RibbonPageHesabat)
        End If

        Dim accountingGroups As New List(Of RibbonPageGroup)()
        If WorkspaceCatalogPageAvailable(RibbonPageHesabat) Then
            ' The Branches and Projects groups are left out because they already have their own modules above.
            accountingGroups.AddRange(SilaWorkspaceDynamicRibbonManager.GetGroups(RibbonPageHesabat).Where(Function(group As RibbonPageGroup) Not RibbonPageGroup_Branches Is Nothing AndAlso Not String.Equals(group.Name, RibbonPageGroup_Branches.Name, StringComparison.Ordinal) AndAlso Not String.Equals(group.Name, RibbonPageGroup_Projects.Name, StringComparison.Ordinal)))
        End If
        If WorkspaceCatalogPageAvailable(RibbonPagePayroll) Then
            accountingGroups.AddRange(SilaWorkspaceDynamicRibbonManager.GetGroups(RibbonPagePayroll))
        End If
        ' Prefers the accounting page as the Accounting module's source and falls back to the
        ' payroll page. With the accounting page unavailable, the module is built from payroll
        ' groups only.
        Dim accountingSourcePage As RibbonPage = If(WorkspaceCatalogPageAvailable(RibbonPageHesabat), RibbonPageHesabat, RibbonPagePayroll)
        AddWorkspaceCatalogModule(modules, "Accounting", WorkspaceCatalogPageCaption(RibbonPageHesabat, "الحسابات"), "المالية", BarQaidMaly, accountingSourcePage, accountingGroups, globalGroupNames, Nothing, Nothing, accountingSourcePage)
        AddWorkspaceCatalogPageModule(modules, "FixedAssets", "المالية", RibbonPageFixedAssets, globalGroupNames, Nothing, Nothing)

        Dim workOrderGroups() As RibbonPageGroup = SilaWorkspaceDynamicRibbonManager.GetGroups(RibbonPage_GarmetraAmal)
        AddWorkspaceCatalogModule(modules, ManufacturingModuleType, WorkspaceCatalogPageCaption(RibbonPage_GarmetraAmal, "أوامر العمل والتصنيع"), "التشغيل", BarFatoraEntaj, RibbonPage_GarmetraAmal, workOrderGroups, globalGroupNames, Nothing, Nothing, RibbonPage_GarmetraAmal)
        AddWorkspaceCatalogPageModule(modules, "Rooms", "التشغيل", RibbonPageRoom, globalGroupNames, Nothing, Nothing)
        AddWorkspaceCatalogPageModule(modules, "HospitalManagement", "التشغيل", RibbonPageHospitalCard, globalGroupNames, Nothing, Nothing)
        If WorkspaceCatalogPageAvailable(RibbonPageHospitalHaraka) Then
            AddWorkspaceCatalogModule(modules, "HospitalReception", WorkspaceCatalogGroupCaption(RibbonPageGroup_Haraka, "الاستقبال والفوترة"), "التشغيل", BarHospitalSick, Nothing, New RibbonPageGroup() {RibbonPageGroup_Haraka, RibbonPageGroup_HospitalReport}, globalGroupNames, Nothing, Nothing, RibbonPageHospitalHaraka)
            AddWorkspaceCatalogModule(modules, "HospitalClinics", WorkspaceCatalogGroupCaption(RibbonPageGroup_HospitalClinics, "العيادات والمختبر"), "التشغيل", BarHospitalDoctorCard, Nothing, New RibbonPageGroup() {RibbonPageGroup_HospitalClinics, RibbonPageGroup_HospitalClinicsReport}, globalGroupNames, Nothing, Nothing, RibbonPageHospitalHaraka)
            AddWorkspaceCatalogModule(modules, "HospitalInpatient", WorkspaceCatalogGroupCaption(RibbonPageGroup_HospitalInpatient, "الإيواء والعمليات"), "التشغيل", BarHospitalAdmissionBoard, Nothing, New RibbonPageGroup() {RibbonPageGroup_HospitalInpatient, RibbonPageGroup_HospitalInpatientReport}, globalGroupNames, Nothing, Nothing, RibbonPageHospitalHaraka)
        End If

        Dim settingsGroups As List(Of RibbonPageGroup) = SilaWorkspaceDynamicRibbonManager.GetGroups(RibbonPageSetting).
            Concat(SilaWorkspaceDynamicRibbonManager.GetGroups(RibbonPageSecurity)).
            ToList()
        AddWorkspaceCatalogModule(modules, "Settings", "الإعدادات", "الموارد والإدارة", BarSetting, RibbonPageSetting, settingsGroups, globalGroupNames, Nothing, Nothing, RibbonPageSetting)
        ' LastOrDefault picks the most recently added module with key Settings, ignoring case, so
        ' a later duplicate key would take precedence.
        Dim settingsModule As VelratoWorkspaceModuleDefinition = modules.LastOrDefault(Function(moduleDefinition) moduleDefinition IsNot Nothing AndAlso String.Equals(moduleDefinition.Key, "Settings", StringComparison.OrdinalIgnoreCase))
        If settingsModule IsNot Nothing Then
            ' Renumbers the Settings groups 0, 1, 2… in their current list order. For example, two
            ' settings-page groups followed by one security-page group get orders 0, 1 and 2, so
            ' any sort on DisplayOrder keeps this sequence.
            For moduleGroupIndex = 0 To settingsModule.Groups.Count - 1
                settingsModule.Groups(moduleGroupIndex).DisplayOrder = moduleGroupIndex
            Next
        End If

        ' Every page listed here counts as handled even if it produced no module, for example
        ' because it was unavailable. Null or blank-named pages are not recorded.
        For Each sourcePage As RibbonPage In New RibbonPage() {RibbonPageFatora, RibbonPageAlmakhzon, RibbonPageAlEsalat, RibbonPageCards, RibbonPageHesabat, RibbonPageFixedAssets, RibbonPage_GarmetraAmal, RibbonPageRoom, RibbonPageHospitalCard, RibbonPageHospitalHaraka, RibbonPagePayroll, RibbonPageSecurity, RibbonPageSetting}
            If sourcePage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(sourcePage.Name) Then
                workspacePageNames.Add(sourcePage.Name)
            End If
        Next

        ' Runs after the fixed invoice modules have claimed their groups, so only invoice-page
        ' groups not yet in globalGroupNames become separate modules here.
        For Each group As RibbonPageGroup In RibbonPageFatora.Groups
            If group Is Nothing OrElse globalGroupNames.Contains(group.Name) Then
                Continue For
            End If

            AddWorkspaceCatalogModule(modules, group.Name, WorkspaceCatalogGroupCaption(group, RibbonPageFatora.Text), "التشغيل", WorkspaceCatalogFirstUsableItem(group), RibbonPageFatora, New RibbonPageGroup() {group}, globalGroupNames, Nothing, Nothing, Nothing)
        Next

        ' Any discovered page whose name is not in workspacePageNames becomes a whole-page module
        ' filed under the extra-applications category.
        For Each page As RibbonPage In sourcePages
            If page Is Nothing OrElse workspacePageNames.Contains(page.Name) Then
                Continue For
            End If

            AddWorkspaceCatalogPageModule(modules, page.Name, "تطبيقات إضافية", page, globalGroupNames, Nothing, Nothing)
        Next

        ' The order of these passes matters. The coverage pass runs after the tools module is
        ' merged, so commands already placed there count as represented and are not duplicated.
        ' Normalization, the Branches move and the marble placement then also see the commands
        ' that coverage added.
        AddWorkspaceCatalogToolsModule(modules, sourcePages, catalogToolItemNames)
        MergeWorkspaceToolsIntoSettings(modules)
        EnsureWorkspaceCatalogCoverage(sourcePages, modules)
        NormalizeWorkspaceCommandOwnership(modules)
        MoveWorkspaceCatalogCommandToOwner(modules, BarBranch, "Branches")
        PlaceWorkspaceMarbleCommands(modules)

        ' Layout-only mode returns every module sorted by DisplayOrder. It skips the command,
        ' activity and authorization filters and the audit update.
        If _permissionLayoutOnly Then
            Return modules.OrderBy(Function(moduleDefinition) moduleDefinition.DisplayOrder).ToList()
        End If

        ' Modules with no commands or with a disallowed activity key are dropped before
        ' authorization is applied, so no routes are built for them.
        Dim availableModules = modules.
            Where(Function(definition As VelratoWorkspaceModuleDefinition) definition IsNot Nothing AndAlso definition.HasCommands AndAlso WorkspaceCatalogModuleActivityAllowed(definition.Key)).
            ToList()
        ' Authorization must be applied here before the next filter reads
        ' definition.Authorization. Without it, every module would have Authorization still unset
        ' by this pass and would be removed.
        For Each definition As VelratoWorkspaceModuleDefinition In availableModules
            ApplyWorkspaceAuthorizationAndRoutes(definition)
        Next
        availableModules = availableModules.
            Where(Function(definition As VelratoWorkspaceModuleDefinition) definition.Authorization IsNot Nothing AndAlso definition.Authorization.ModuleAllowed).
            ToList()
        ' The audit receives only the modules that survived both filters. Unlike the layout-only
        ' branch, this list keeps insertion order rather than being sorted.
        UpdateWorkspaceCatalogAudit(sourcePages, availableModules)
        Return availableModules
    End Function

    Private Sub EnsureWorkspaceCatalogCoverage(sourcePages As IEnumerable(Of RibbonPage), modules As List(Of VelratoWorkspaceModuleDefinition))
        ' With either input Nothing, the pass does nothing and the module list is left unchanged.
        If sourcePages Is Nothing OrElse modules Is Nothing Then
            Return
        End If

        ' Holds one projection key per command already placed, built from the group's page name,
        ' its source group name and the command. Expected commands are checked against these keys.
        Dim representedCommands = New System.Collections.Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
        For Each definitionEntry In modules.Where(Function(definition As VelratoWorkspaceModuleDefinition) definition IsNot Nothing)
            For Each commandGroup In definitionEntry.Groups.Where(Function(group As VelratoWorkspaceCommandGroupDefinition) group IsNot Nothing AndAlso group.Commands IsNot Nothing)
                For Each item In commandGroup.Commands.Where(Function(command As VelratoWorkspaceCommandDefinition) command IsNot Nothing)
                    representedCommands.Add(WorkspaceCatalogProjectionKey(WorkspaceCatalogCommandGroupPageName(definitionEntry, commandGroup), commandGroup.SourceGroupName, item))
                Next
            Next
        Next

        For Each expectedCommand As WorkspaceExpectedRibbonCommand In EnumerateWorkspaceExpectedRibbonCommands(sourcePages)
            ' A missing item or null name becomes an empty string, and the name is trimmed. A name
            ' of only spaces therefore has length 0 and is skipped.
            Dim expectedCommandName As String = If(expectedCommand.SourceItem Is Nothing, String.Empty, If(expectedCommand.SourceItem.Name, String.Empty).Trim())
            Dim expectedProjectionKey As String = WorkspaceCatalogExpectedProjectionKey(expectedCommand)
            ' Add returns False when the key is already present, so this both skips commands
            ' already placed and records the key. A second expected command with the same key is
            ' therefore handled only once.
            If expectedCommandName.Length = 0 OrElse WorkspaceCatalogCommandIsRepresentedContextually(expectedCommandName) OrElse Not representedCommands.Add(expectedProjectionKey) Then
                Continue For
            End If

            Dim sourcePage = expectedCommand.SourcePage
            Dim sourceGroup = expectedCommand.SourceGroup
            ' Looks first for a module matching both page and group, then for any module owning
            ' the page.
            Dim coverageOwner = FindWorkspaceCatalogCoverageOwner(modules, sourcePage, sourceGroup)
            If coverageOwner Is Nothing Then
                ' No module owns this page or group, so a new one keyed by the group name is
                ' created with an empty category. It is passed Nothing instead of
                ' globalGroupNames, so this group is not recorded as claimed. The owner is then
                ' looked up again with the same match used for exact owners.
                AddWorkspaceCatalogModule(modules, sourceGroup.Name, WorkspaceCatalogGroupCaption(sourceGroup, sourcePage.Text), String.Empty, expectedCommand.SourceItem, sourcePage, New RibbonPageGroup() {sourceGroup}, Nothing, Nothing, Nothing, sourcePage)
                coverageOwner = modules.LastOrDefault(Function(definition As VelratoWorkspaceModuleDefinition) WorkspaceCatalogCoverageOwnerMatches(definition, sourcePage, sourceGroup))
            End If
            If coverageOwner Is Nothing Then
                Continue For
            End If

            ' The owner may already hold the command, for example a module just created from this
            ' same source item and group. Checking by projection key avoids adding it twice.
            If coverageOwner.Groups.Where(Function(commandGroup As VelratoWorkspaceCommandGroupDefinition) commandGroup IsNot Nothing AndAlso commandGroup.Commands IsNot Nothing).Any(Function(commandGroup As VelratoWorkspaceCommandGroupDefinition) commandGroup.Commands.Any(Function(item As VelratoWorkspaceCommandDefinition) item IsNot Nothing AndAlso WorkspaceCatalogProjectionKeyMatches(expectedProjectionKey, commandGroup, item))) Then
                Continue For
            End If

            ' Reuses the owner's group for this source group when one exists. Otherwise it creates
            ' one keyed and named after the source group and ordered by the group's ribbon
            ' position.
            Dim workspaceGroup As VelratoWorkspaceCommandGroupDefinition = coverageOwner.Groups.FirstOrDefault(Function(commandGroup As VelratoWorkspaceCommandGroupDefinition) WorkspaceCatalogCoverageGroupMatches(commandGroup, sourceGroup))
            If workspaceGroup Is Nothing Then
                workspaceGroup = New VelratoWorkspaceCommandGroupDefinition() With {
                    .Key = sourceGroup.Name,
                    .Caption = WorkspaceCatalogGroupCaption(sourceGroup, String.Empty),
                    .SourceGroupName = sourceGroup.Name,
                    .DisplayOrder = WorkspaceCatalogGroupOrder(sourceGroup),
                    .SourceGroup = sourceGroup
                }
                coverageOwner.Groups.Add(workspaceGroup)
            End If

            Dim catalogCommand = CreateWorkspaceCatalogCommand(expectedCommand.SourceItem, workspaceGroup.Caption, expectedCommand.ItemOrder, expectedCommand.SourceLink)
            workspaceGroup.Commands.Add(catalogCommand)
            ' Rebuilds the list sorted by ItemOrder, then by caption ignoring case. For example,
            ' orders 2 "B", 1 "C" and 2 "A" become C, A, B. Because ToList makes a new list, any
            ' reference to the old Commands list stops seeing later changes.
            workspaceGroup.Commands = workspaceGroup.Commands.OrderBy(Function(command As VelratoWorkspaceCommandDefinition) command.ItemOrder).ThenBy(Function(command As VelratoWorkspaceCommandDefinition) command.Caption, StringComparer.CurrentCultureIgnoreCase).ToList()
            ' Groups are re-sorted the same way, by DisplayOrder then caption, so a newly created
            ' group takes its ordered place rather than staying at the end.
            coverageOwner.Groups = coverageOwner.Groups.OrderBy(Function(commandGroup As VelratoWorkspaceCommandGroupDefinition) commandGroup.DisplayOrder).ThenBy(Function(commandGroup As VelratoWorkspaceCommandGroupDefinition) commandGroup.Caption, StringComparer.CurrentCultureIgnoreCase).ToList()
        Next
    End Sub

    ''' <summary>
    ''' Returns the first module matching both page and group. Failing that, it returns the first
    ''' module that owns the page, or Nothing when neither exists or modules is Nothing.
    ''' </summary>
    Private Shared Function FindWorkspaceCatalogCoverageOwner(modules As IEnumerable(Of VelratoWorkspaceModuleDefinition), sourcePage As RibbonPage, sourceGroup As RibbonPageGroup) As VelratoWorkspaceModuleDefinition
        If modules Is Nothing Then
            Return Nothing
        End If

        Dim exactOwner = modules.FirstOrDefault(Function(definition As VelratoWorkspaceModuleDefinition) WorkspaceCatalogCoverageOwnerMatches(definition, sourcePage, sourceGroup))
        Return If(exactOwner, modules.FirstOrDefault(Function(definition As VelratoWorkspaceModuleDefinition) WorkspaceCatalogModuleOwnsPage(definition, sourcePage)))
    End Function
End Class
