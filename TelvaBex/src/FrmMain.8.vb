' Builds workspace catalog module definitions out of ribbon pages and groups, gives each one its
' category, landing dashboard and icons, and removes duplicate commands across modules.
' AddWorkspaceCatalogModule turns groups into command groups, sorts them, derives an icon and a
' description, and appends the module to the caller's list. The caller's consumedGroups set
' records which ribbon group names went into a module. NormalizeWorkspaceCommandOwnership and
' MoveWorkspaceCatalogCommandToOwner then work on the finished list. Both compare commands by keys
' built from the page name, the group name, the item name and the document context.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraPrinting
Imports ZaldaTor

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Adds at most one module to modules. A module that ends up with no commands is dropped, but
    ''' the names of groups it used stay in consumedGroups.
    ''' </summary>
    Private Sub AddWorkspaceCatalogModule(modules As List(Of VelratoWorkspaceModuleDefinition),
                                          moduleKey As String,
                                          caption As String,
                                          category As String,
                                          iconItem As BarItem,
                                          iconPage As RibbonPage,
                                          sourceGroups As IEnumerable(Of RibbonPageGroup),
                                          consumedGroups As HashSet(Of String),
                                          Optional excludedItems As HashSet(Of String) = Nothing,
                                          Optional extraItems As IEnumerable(Of BarItem) = Nothing,
                                          Optional sourcePage As RibbonPage = Nothing)
        ' A null list or a blank key is a silent no-op, so nothing is added and nothing is marked
        ' as consumed.
        If modules Is Nothing OrElse String.IsNullOrWhiteSpace(moduleKey) Then Return

        ' A null group sequence counts as empty, and null entries are dropped before any index or
        ' count is read.
        Dim validGroups = If(sourceGroups, Enumerable.Empty(Of RibbonPageGroup)()).Where(Function(group) group IsNot Nothing).ToList()
        ' The source page is chosen in this order: sourcePage, then iconPage, then the page that
        ' owns the first valid group.
        Dim resolvedPage = If(sourcePage, iconPage)
        If resolvedPage Is Nothing AndAlso validGroups.Count > 0 Then
            resolvedPage = WorkspaceCatalogOwnerPage(validGroups(0))
        End If
        ' modules.Count is the index this module will take. Modules without a page therefore sort
        ' in the 90000 band, in the order they were added.
        Dim definition As New VelratoWorkspaceModuleDefinition() With {
            .Key = moduleKey,
            .Caption = WorkspaceCatalogCleanCaption(caption),
            .Category = If(category, String.Empty),
            .SourcePage = resolvedPage,
            .SourcePageName = If(resolvedPage Is Nothing, String.Empty, resolvedPage.Name),
            .SourcePageOrder = WorkspaceCatalogPageOrder(resolvedPage),
            .DisplayOrder = WorkspaceCatalogModuleSourceOrder(resolvedPage, validGroups, modules.Count),
            .SvgImage = iconPage?.ImageOptions.SvgImage
        }

        ' The SVG comes from iconPage first and from iconItem only as a fallback. The raster image
        ' always comes from iconItem when one is given.
        If definition.SvgImage Is Nothing AndAlso iconItem IsNot Nothing Then
            definition.SvgImage = iconItem.ImageOptions.SvgImage
        End If
        If iconItem IsNot Nothing Then
            definition.RasterImage = WorkspaceCatalogRasterImage(iconItem)
        End If

        If validGroups.Count > 0 Then
            For Each pageGroup In validGroups
                ' A group that builds to Nothing contributes no commands, and its name is not
                ' recorded in consumedGroups.
                Dim commandGroup = BuildWorkspaceCatalogCommandGroup(pageGroup, excludedItems)
                If commandGroup Is Nothing Then Continue For

                definition.Groups.Add(commandGroup)
                If consumedGroups IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(pageGroup.Name) Then
                    consumedGroups.Add(pageGroup.Name)
                End If
            Next
        End If

        AddWorkspaceCatalogExtraItems(definition, extraItems, excludedItems)
        ' Groups are ordered by their own DisplayOrder, and ties are broken by caption, ignoring
        ' case under the current culture.
        definition.Groups = definition.Groups.OrderBy(Function(group) group.DisplayOrder).ThenBy(Function(group) group.Caption, StringComparer.CurrentCultureIgnoreCase).ToList()
        ' This check runs after the extra items are added, so a module made only of extra items is
        ' still kept.
        If Not definition.HasCommands Then
            Return
        End If

        ' With no image from the page or item, the first command that has either image lends both
        ' of its images. One of them may be Nothing.
        If definition.SvgImage Is Nothing AndAlso definition.RasterImage Is Nothing Then
            Dim firstCommand = definition.Groups.SelectMany(Function(group) group.Commands).FirstOrDefault(Function(command) command IsNot Nothing AndAlso (command.SvgImage IsNot Nothing OrElse command.RasterImage IsNot Nothing))
            If firstCommand IsNot Nothing Then
                definition.SvgImage = firstCommand.SvgImage
                definition.RasterImage = firstCommand.RasterImage
            End If
        End If

        If definition.SvgImage Is Nothing AndAlso definition.RasterImage Is Nothing Then
            definition.SvgImage = BarItem?.ImageOptions.SvgImage
        End If

        ' The description joins up to three distinct, non-empty cleaned group captions. For
        ' example, captions "Sales", "sales", "Reports", "Tools" and "Other" give "Sales  |
        ' Reports  |  Tools", because the case-insensitive Distinct keeps the first spelling.
        definition.Description = String.Join("  |  ", definition.Groups.Select(Function(group) WorkspaceCatalogCleanCaption(group.Caption)).Where(Function(value) value.Length > 0).Distinct(StringComparer.CurrentCultureIgnoreCase).Take(3))
        ' Presentation runs last, so its mapped category and icon replace what the caller passed
        ' and what was derived above.
        ApplyWorkspaceModulePresentation(definition, modules.Count)
        modules.Add(definition)
    End Sub

    ''' <summary>
    ''' Assigns the fixed presentation for known module keys. Keys not listed in the Select Case
    ''' keep their caller-supplied category, landing kind and images.
    ''' </summary>
    Private Sub ApplyWorkspaceModulePresentation(definition As VelratoWorkspaceModuleDefinition, discoveryIndex As Integer)
        If definition Is Nothing Then Return

        ' IconKey always mirrors Key, whatever the key is.
        definition.IconKey = definition.Key
        ' A negative order is pushed into the 90000 band, the same band
        ' WorkspaceCatalogModuleSourceOrder uses for modules without a page. This keeps such
        ' modules after every page-ordered one.
        If definition.DisplayOrder < 0 Then
            definition.DisplayOrder = 90000 + Math.Max(0, discoveryIndex)
        End If

        Dim iconItem As BarItem = Nothing
        Select Case definition.Key
            Case SalesModuleType
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.InvoiceDashboard
                definition.DashboardProviderKey = "Invoices.Sales"
                iconItem = BarFatoraPay
            Case PurchasesModuleType
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.InvoiceDashboard
                definition.DashboardProviderKey = "Invoices.Purchases"
                iconItem = BarFatoraShra
            Case "StockDocuments"
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.InvoiceDashboard
                definition.DashboardProviderKey = "Invoices.StockDocuments"
                iconItem = BarFatoraStore
            ' Inventory maps no icon item, so it keeps the images derived in
            ' AddWorkspaceCatalogModule, and the method returns at the iconItem check.
            Case InventoryModuleType
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = InventoryModuleType
            Case ManufacturingModuleType
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = ManufacturingModuleType
                iconItem = BarFatoraEntaj
            Case "Rooms"
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Rooms"
                iconItem = BarRoom
            Case "HospitalManagement"
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Hospital.Management"
                iconItem = BarHospitalEiada
            Case "HospitalReception"
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Hospital.Reception"
                iconItem = BarHospitalSick
            Case "HospitalClinics"
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Hospital.Clinics"
                iconItem = BarHospitalDoctorCard
            Case "HospitalInpatient"
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Hospital.Inpatient"
                iconItem = BarHospitalAdmissionBoard
            Case "Collections"
                definition.Category = "المالية"
                definition.LandingKind = VelratoWorkspaceLandingKind.ReceiptDashboard
                definition.DashboardProviderKey = "Receipts.Collections"
                iconItem = BarEsalQabd
            Case PaymentsModuleType
                definition.Category = "المالية"
                definition.LandingKind = VelratoWorkspaceLandingKind.ReceiptDashboard
                definition.DashboardProviderKey = "Receipts.Payments"
                iconItem = BarEsalSarf
            Case SettlementsModuleType
                definition.Category = "المالية"
                definition.LandingKind = VelratoWorkspaceLandingKind.ReceiptDashboard
                definition.DashboardProviderKey = "Receipts.Settlements"
                iconItem = BarEsalTahweel
            Case "ForeignCurrency"
                definition.Category = "المالية"
                definition.LandingKind = VelratoWorkspaceLandingKind.ReceiptDashboard
                definition.DashboardProviderKey = "Receipts.ForeignCurrency"
                iconItem = BarCurrencyEsalShra
            Case "Accounting"
                definition.Category = "المالية"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Accounting"
                iconItem = BarQaidMaly
            Case "AccountCards"
                definition.Category = "المالية"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "AccountCards"
                iconItem = BarTree
            Case "FixedAssets"
                definition.Category = "المالية"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "FixedAssets"
                iconItem = BarFixedAssetCard
            Case "Projects"
                definition.Category = "التشغيل"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Projects"
                iconItem = BarProject
            Case "Branches"
                definition.Category = "الإدارة"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Branches"
                iconItem = BarBranch
            Case "Payroll"
                definition.Category = "الموارد والإدارة"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "Payroll"
                iconItem = BarPayrollRun
            ' Security sets only a category and an icon. Its landing kind and dashboard provider
            ' stay as they were.
            Case "Security"
                definition.Category = "الإدارة"
                iconItem = BarSecurity
            ' Settings and Tools share the SystemStatus dashboard provider and differ only in
            ' their icon item.
            Case "Settings"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "SystemStatus"
                definition.Category = "الإدارة"
                iconItem = BarSetting
            Case "Tools"
                definition.LandingKind = VelratoWorkspaceLandingKind.OperationalDashboard
                definition.DashboardProviderKey = "SystemStatus"
                definition.Category = "الإدارة"
                iconItem = BarQuery
        End Select

        ' Only a mapped icon item can change the images here, and unmapped keys leave them
        ' untouched.
        If iconItem Is Nothing Then Return

        ' Each mapped image replaces the current one only when it is non-null. A bar item with
        ' only a raster image therefore keeps the earlier SVG beside the new raster.
        If iconItem.ImageOptions.SvgImage IsNot Nothing Then
            definition.SvgImage = iconItem.ImageOptions.SvgImage
        End If
        Dim rasterImage = WorkspaceCatalogRasterImage(iconItem)
        If rasterImage IsNot Nothing Then
            definition.RasterImage = rasterImage
        End If
    End Sub

    ''' <summary>
    ''' Gives a sort value in bands of 100 per ribbon page, offset by ten per position of the
    ''' module's earliest group. For example, page order 3 with groups at indices 2 and 1 gives
    ''' 3*100 + 1*10 = 310, and no page with discovery index 5 gives 90005.
    ''' </summary>
    Private Function WorkspaceCatalogModuleSourceOrder(sourcePage As RibbonPage,
                                                       sourceGroups As IList(Of RibbonPageGroup),
                                                       discoveryIndex As Integer) As Integer
        If sourcePage Is Nothing Then Return 90000 + Math.Max(0, discoveryIndex)

        Dim pageOrder = WorkspaceCatalogPageOrder(sourcePage)
        Dim firstGroupOrder = 0
        If sourceGroups IsNot Nothing AndAlso sourceGroups.Count > 0 Then
            ' Groups that do not belong to sourcePage have an IndexOf of -1 and are ignored. When
            ' none match, DefaultIfEmpty makes the offset 0.
            firstGroupOrder = sourceGroups.Select(Function(group) sourcePage.Groups.IndexOf(group)).Where(Function(value) value >= 0).DefaultIfEmpty(0).Min()
        End If

        ' A negative page order is clamped to 0, so such a page sorts into the first band.
        Return Math.Max(0, pageOrder) * 100 + firstGroupOrder * 10
    End Function

    ''' <summary>
    ''' Makes each command appear in at most one module, unless its owner rules allow more. Modules
    ''' are visited by DisplayOrder, then caption, so the earliest module to claim a duplicate key
    ''' keeps the command. Groups emptied by this are removed.
    ''' </summary>
    Private Sub NormalizeWorkspaceCommandOwnership(modules As IEnumerable(Of VelratoWorkspaceModuleDefinition))
        If modules Is Nothing Then Return

        Dim seenCommands = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each definition In modules.Where(Function(candidate) candidate IsNot Nothing).OrderBy(Function(candidate) candidate.DisplayOrder).ThenBy(Function(candidate) candidate.Caption, StringComparer.CurrentCultureIgnoreCase)
            For groupIndex = 0 To definition.Groups.Count - 1
                Dim group = definition.Groups(groupIndex)
                If group Is Nothing OrElse group.Commands Is Nothing Then Continue For

                Dim commandIndex = 0
                ' A While loop is used because RemoveAt shifts the next command into the same
                ' index. The index advances only when the command is kept.
                While commandIndex < group.Commands.Count
                    Dim command = group.Commands(commandIndex)
                    Dim commandKey = WorkspaceCatalogCommandKey(command)
                    ' Example key: page "HomePage", group "grpSales", item "barNew", document type
                    ' 4, sheet 0 and a single instance give "HomePage|grpSales|barNew:4:0:S".
                    Dim projectionKey = WorkspaceCatalogProjectionKey(WorkspaceCatalogCommandGroupPageName(definition, group), group.SourceGroupName, command)
                    Dim preferredOwner = WorkspaceCatalogPreferredOwner(commandKey)
                    Dim allowContextualOwner = WorkspaceCatalogAllowsContextualOwner(commandKey, definition.Key)
                    Dim duplicateKey = projectionKey
                    ' Contextual ownership prefixes the module key. The same command can then
                    ' remain once in each module that allows it, while repeats inside one module
                    ' are still removed.
                    If allowContextualOwner AndAlso duplicateKey.Length > 0 Then
                        duplicateKey = definition.Key & "|" & duplicateKey
                    End If

                    ' A command is dropped when another module is its preferred owner and this
                    ' module has no contextual claim. It is also dropped when its duplicate key
                    ' was already seen in an earlier module or group.
                    If (preferredOwner.Length > 0 AndAlso Not String.Equals(preferredOwner, definition.Key, StringComparison.OrdinalIgnoreCase) AndAlso Not allowContextualOwner) OrElse
                                    (duplicateKey.Length > 0 AndAlso Not seenCommands.Add(duplicateKey)) Then
                        group.Commands.RemoveAt(commandIndex)
                        Continue While
                    End If

                    commandIndex += 1
                End While
            Next

            ' Groups are walked backwards so RemoveAt does not shift groups that have not been
            ' checked yet. Groups that were already empty or had null commands are removed too.
            For groupIndex = definition.Groups.Count - 1 To 0 Step -1
                Dim group = definition.Groups(groupIndex)
                If group Is Nothing OrElse group.Commands Is Nothing OrElse group.Commands.Count = 0 Then
                    definition.Groups.RemoveAt(groupIndex)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes every command whose source item has the same name, ignoring case, from all modules
    ''' except the one keyed ownerKey. The owner's own copy is not touched.
    ''' </summary>
    Private Shared Sub MoveWorkspaceCatalogCommandToOwner(modules As IEnumerable(Of VelratoWorkspaceModuleDefinition),
                                                          sourceItem As BarItem,
                                                          ownerKey As String)
        If modules Is Nothing OrElse sourceItem Is Nothing OrElse String.IsNullOrWhiteSpace(sourceItem.Name) Then Return

        Dim sourceItemName = sourceItem.Name
        ' If no module carries ownerKey, nothing is removed, so the command is never stripped from
        ' every module.
        If Not modules.Any(Function(definition) definition IsNot Nothing AndAlso String.Equals(definition.Key, ownerKey, StringComparison.OrdinalIgnoreCase)) Then Return

        For Each definition In modules.Where(Function(candidate) candidate IsNot Nothing AndAlso Not String.Equals(candidate.Key, ownerKey, StringComparison.OrdinalIgnoreCase))
            For groupIndex = definition.Groups.Count - 1 To 0 Step -1
                Dim group = definition.Groups(groupIndex)
                If group Is Nothing OrElse group.Commands Is Nothing Then Continue For

                group.Commands.RemoveAll(Function(command) command IsNot Nothing AndAlso command.SourceItem IsNot Nothing AndAlso String.Equals(command.SourceItem.Name, sourceItemName, StringComparison.OrdinalIgnoreCase))
                ' A group is removed only when this pass leaves it with no commands. A group whose
                ' Commands is null was skipped above and stays.
                If group.Commands.Count = 0 Then
                    definition.Groups.RemoveAt(groupIndex)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The ribbon item name is preferred over the command's own Key. Both are trimmed, and a
    ''' command with neither gives an empty string.
    ''' </summary>
    Private Shared Function WorkspaceCatalogCommandKey(command As VelratoWorkspaceCommandDefinition) As String
        If command Is Nothing Then Return String.Empty
        If command.SourceItem IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(command.SourceItem.Name) Then
            Return command.SourceItem.Name.Trim()
        End If

        Return If(command.Key, String.Empty).Trim()
    End Function

    Private Shared Function WorkspaceCatalogCommandContextKey(command As VelratoWorkspaceCommandDefinition) As String
        If command Is Nothing Then Return String.Empty

        ' A positive DocumentInfo.DocumentType overrides BaseDocumentType. Zero or negative values
        ' keep the base type.
        Dim documentType = command.BaseDocumentType
        Dim allowMultiple = False
        If command.DocumentInfo IsNot Nothing Then
            If command.DocumentInfo.DocumentType > 0 Then
                documentType = command.DocumentInfo.DocumentType
            End If
            allowMultiple = command.DocumentInfo.AllowMultiple
        End If

        ' Invariant-culture formatting keeps the key the same under every user locale. M or S
        ' marks whether the document allows multiple instances.
        Return String.Join(":",
                           WorkspaceCatalogCommandKey(command),
                           documentType.ToString(Globalization.CultureInfo.InvariantCulture),
                           command.SheetID.ToString(Globalization.CultureInfo.InvariantCulture),
                           If(allowMultiple, "M", "S"))
    End Function

    ''' <summary>
    ''' Prefers the page that owns the command's own source group over the module's page. A module
    ''' can merge groups from a page other than its source page, and those commands then keep their
    ''' real page in the key.
    ''' </summary>
    Private Function WorkspaceCatalogCommandGroupPageName(moduleDefinition As VelratoWorkspaceModuleDefinition,
                                                          commandGroup As VelratoWorkspaceCommandGroupDefinition) As String
        If commandGroup IsNot Nothing AndAlso commandGroup.SourceGroup IsNot Nothing Then
            Dim groupPage = WorkspaceCatalogOwnerPage(commandGroup.SourceGroup)
            If groupPage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(groupPage.Name) Then
                Return groupPage.Name.Trim()
            End If
        End If

        If moduleDefinition Is Nothing Then Return String.Empty
        Return If(moduleDefinition.SourcePageName, String.Empty).Trim()
    End Function

    ''' <summary>
    ''' Null page or group names become empty. The key still has its two separators, so commands
    ''' from unnamed pages or groups compare only on their context key.
    ''' </summary>
    Private Shared Function WorkspaceCatalogProjectionKey(sourcePageName As String,
                                                          sourceGroupName As String,
                                                          command As VelratoWorkspaceCommandDefinition) As String
        Return String.Join("|",
                           If(sourcePageName, String.Empty).Trim(),
                           If(sourceGroupName, String.Empty).Trim(),
                           WorkspaceCatalogCommandContextKey(command))
    End Function

End Class
