' Builds the workspace catalog from the main form's ribbon and keeps the workspace ribbon in step
' with whichever form is active. Ribbon pages are collected by reflection over FrmMain's
' page-typed properties and fields, cached while non-empty, then filtered by visibility, security
' and permission checks and sorted by their position among the main ribbon pages. Group order is
' derived from page order, so group 2 on the page at index 3 sorts as 3002. A "Tools" module is
' folded into "Settings", and forms are mapped to module keys so that activating a form projects
' the matching module onto the ribbon.
Imports System.Data.SqlClient
Imports System.Reflection
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars
Imports DevExpress.XtraCharts
Imports DevExpress.XtraReports.UI
Imports ZaldaTor.Billing.Constants
Imports ZaldaTor.Billing.Licensing
Imports ZaldaTor.Billing.Versioning
Imports ZaldaTor.Billing.Database
Imports ZaldaTor.Billing.Extensions
Imports ZaldaTor.Billing.Reporting
Imports ZaldaTor.Billing.Telegram
Imports ZaldaTor.Core
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Changes the passed list in place. If only Tools exists, it is renamed to Settings and
    ''' re-presented at its own index. Otherwise each Tools group is copied into Settings with only
    ''' the commands whose catalog keys are not already there, and Tools is then removed.
    ''' </summary>
    Private Sub MergeWorkspaceToolsIntoSettings(modules As List(Of VelratoWorkspaceModuleDefinition))
        If modules Is Nothing Then Exit Sub

        Dim settingsModule = modules.
            FirstOrDefault(Function(definition) definition IsNot Nothing AndAlso String.Equals(definition.Key, "Settings", StringComparison.OrdinalIgnoreCase))
        Dim toolsModule = modules.
            FirstOrDefault(Function(definition) definition IsNot Nothing AndAlso String.Equals(definition.Key, "Tools", StringComparison.OrdinalIgnoreCase))

        ' Without a Tools module there is nothing to merge, so Settings keeps its groups and their
        ' order untouched.
        If toolsModule Is Nothing Then Exit Sub
        If settingsModule Is Nothing Then
            toolsModule.Key = "Settings"
            toolsModule.Caption = "الإعدادات"
            ApplyWorkspaceModulePresentation(toolsModule, modules.IndexOf(toolsModule))
            Exit Sub
        End If

        ' Seeds a case-insensitive set with the key of every existing Settings command, so a Tools
        ' command with the same key is dropped rather than shown twice.
        Dim settingsCommands = settingsModule.Groups.
            Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
            SelectMany(Function(group) group.Commands).
            Where(Function(command) command IsNot Nothing).
            Select(Function(command) WorkspaceCatalogCommandKey(command)).
            ToHashSet(StringComparer.OrdinalIgnoreCase)

        For Each group In toolsModule.Groups.Where(Function(definition) definition IsNot Nothing)
            ' Raising DisplayOrder to at least 100000 places merged Tools groups after Settings
            ' groups whose orders are below 100000. For example, a Tools group ordered 3002
            ' becomes 100000, while one ordered 250000 keeps 250000.
            Dim merged = New VelratoWorkspaceCommandGroupDefinition With {
                .Key = group.Key,
                .Caption = group.Caption,
                .SourceGroupName = group.SourceGroupName,
                .DisplayOrder = Math.Max(100000, group.DisplayOrder),
                .SourceGroup = group.SourceGroup
            }

            For Each command As VelratoWorkspaceCommandDefinition In group.Commands.Where(Function(candidate) candidate IsNot Nothing)
                ' HashSet.Add returns False for a key already present, so this one call both tests
                ' and records the key. Repeats within Tools itself are also skipped after their
                ' first occurrence.
                If settingsCommands.Add(WorkspaceCatalogCommandKey(command)) Then
                    merged.Commands.Add(command)
                End If
            Next

            ' A group whose commands were all duplicates is discarded instead of being added
            ' empty.
            If merged.Commands.Count > 0 Then settingsModule.Groups.Add(merged)
        Next

        ' Removes every group with no commands, including original Settings groups, then sorts by
        ' DisplayOrder with ties broken by caption using current-culture, case-insensitive
        ' comparison.
        settingsModule.Groups = settingsModule.Groups.
            Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing AndAlso group.Commands.Count > 0).
            OrderBy(Function(group) group.DisplayOrder).
            ThenBy(Function(group) group.Caption, StringComparer.CurrentCultureIgnoreCase).
            ToList()

        ' Tools is removed before the index lookup, so Settings is presented at its position in
        ' the final list.
        modules.Remove(toolsModule)
        ApplyWorkspaceModulePresentation(settingsModule, modules.IndexOf(settingsModule))
    End Sub

    ''' <summary>
    ''' Reflection runs only when the cache is null or empty. Availability is checked again on every
    ''' call, so permission changes show up without a rebuild.
    ''' </summary>
    Private Function DiscoverWorkspaceCatalogPages() As List(Of DevExpress.XtraBars.Ribbon.RibbonPage)
        If _workspaceReflectedCatalogPages Is Nothing OrElse _workspaceReflectedCatalogPages.Count = 0 Then
            _workspaceReflectedCatalogPages = ReflectWorkspaceCatalogPages()
        End If

        Return _workspaceReflectedCatalogPages.
            Where(Function(page) page IsNot Nothing AndAlso WorkspaceCatalogPageAvailable(page)).
            OrderBy(Function(page) WorkspaceCatalogPageOrder(page)).
            ThenBy(Function(page) WorkspaceCatalogPageCaption(page, page.Name), StringComparer.CurrentCultureIgnoreCase).
            ToList()
    End Function

    ''' <summary>
    ''' Main ribbon pages come first, in their ribbon order, followed by pages reached through
    ''' non-indexed properties and then fields, deduplicated by name ignoring case. Reflected pages
    ''' with blank names are skipped, and a getter that throws is ignored so that one failing member
    ''' does not stop discovery.
    ''' </summary>
    Private Function ReflectWorkspaceCatalogPages() As List(Of DevExpress.XtraBars.Ribbon.RibbonPage)
        Dim pages = New List(Of DevExpress.XtraBars.Ribbon.RibbonPage)(GetMainRibbonPages())
        Dim known = pages.Where(Function(page) page IsNot Nothing).Select(Function(page) page.Name).ToHashSet(StringComparer.OrdinalIgnoreCase)
        Dim flags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

        For Each _property In GetType(FrmMain).GetProperties(flags)
            If _property.GetIndexParameters().Length > 0 OrElse Not GetType(DevExpress.XtraBars.Ribbon.RibbonPage).IsAssignableFrom(_property.PropertyType) Then Continue For
            Try
                Dim page = TryCast(_property.GetValue(Me, Nothing), DevExpress.XtraBars.Ribbon.RibbonPage)
                If page IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(page.Name) AndAlso known.Add(page.Name) Then pages.Add(page)
            Catch
            End Try
        Next

        For Each field In GetType(FrmMain).GetFields(flags)
            If Not GetType(DevExpress.XtraBars.Ribbon.RibbonPage).IsAssignableFrom(field.FieldType) Then Continue For
            Try
                Dim page = TryCast(field.GetValue(Me), DevExpress.XtraBars.Ribbon.RibbonPage)
                If page IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(page.Name) AndAlso known.Add(page.Name) Then pages.Add(page)
            Catch
            End Try
        Next

        Return pages
    End Function

    Private Function WorkspaceCatalogPageAvailable(page As DevExpress.XtraBars.Ribbon.RibbonPage) As Boolean
        ' In permission-layout mode every non-null page is listed, bypassing the visibility,
        ' security and command checks.
        If _permissionLayoutOnly Then Return page IsNot Nothing
        If page Is Nothing OrElse Not GetWorkspaceCapturedPageVisible(page) Then Return False
        If Not SecurityColumnAllowed(page.Name, True) Then Return False
        If Not String.IsNullOrWhiteSpace(page.Name) AndAlso Not VelratoModuleAccessService.PermissionAvailable(page.Name) Then Return False

        ' A page qualifies only if it yields at least one expected ribbon command. The payroll
        ' page is the one exception: it is allowed when the payroll run item and the payroll
        ' license both permit it.
        If EnumerateWorkspaceExpectedRibbonCommands(New DevExpress.XtraBars.Ribbon.RibbonPage() {page}).Any() Then Return True
        If String.Equals(page.Name, "RibbonPagePayroll", StringComparison.OrdinalIgnoreCase) Then Return WorkspaceCatalogPayrollAllowed()
        Return False
    End Function

    ''' <summary>
    ''' Order is ten times the page's index among the main ribbon pages, so the page at index 3 gets
    ''' 30. Pages not on the main ribbon get 1000, except payroll, which gets 95 and sorts between
    ''' indexes 9 and 10 (90 and 100).
    ''' </summary>
    Private Function WorkspaceCatalogPageOrder(page As DevExpress.XtraBars.Ribbon.RibbonPage) As Integer
        If page Is Nothing Then Return 1000
        Dim pages = GetMainRibbonPages()
        For index = 0 To pages.Count - 1
            If pages(index) Is page Then Return index * 10
        Next
        If page IsNot Nothing AndAlso String.Equals(page.Name, "RibbonPagePayroll", StringComparison.OrdinalIgnoreCase) Then Return 95
        Return 1000
    End Function

    ''' <summary>
    ''' With no owner page, groupIndex is -1 and clamps to 0, giving 100000. Otherwise it is page
    ''' order times 100 plus the group's index.
    ''' </summary>
    Private Function WorkspaceCatalogGroupOrder(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As Integer
        Dim owner = WorkspaceCatalogOwnerPage(group)
        Dim groupIndex = WorkspaceCatalogGroupIndex(owner, group)
        If owner Is Nothing Then Return 100000 + Math.Max(0, groupIndex)
        Return WorkspaceCatalogPageOrder(owner) * 100 + Math.Max(0, groupIndex)
    End Function

    ''' <summary>
    ''' Pages are compared by reference: main ribbon pages are searched first, then any page-typed
    ''' field of the form. Fields whose read throws are skipped.
    ''' </summary>
    Private Function WorkspaceCatalogOwnerPage(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As DevExpress.XtraBars.Ribbon.RibbonPage
        If group Is Nothing Then Return Nothing
        For Each page In GetMainRibbonPages()
            If WorkspaceCatalogGroupIndex(page, group) >= 0 Then Return page
        Next
        Dim flags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        For Each field In GetType(FrmMain).GetFields(flags)
            If Not GetType(DevExpress.XtraBars.Ribbon.RibbonPage).IsAssignableFrom(field.FieldType) Then Continue For
            Try
                Dim page = TryCast(field.GetValue(Me), DevExpress.XtraBars.Ribbon.RibbonPage)
                If WorkspaceCatalogGroupIndex(page, group) >= 0 Then Return page
            Catch
            End Try
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns -1 when either argument is null or the group is not on the page.
    ''' </summary>
    Private Shared Function WorkspaceCatalogGroupIndex(page As DevExpress.XtraBars.Ribbon.RibbonPage, group As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As Integer
        If page Is Nothing OrElse group Is Nothing Then Return -1
        For index = 0 To page.Groups.Count - 1
            If page.Groups(index) Is group Then Return index
        Next
        Return -1
    End Function

    ''' <summary>
    ''' An exception from the license check counts as not allowed.
    ''' </summary>
    Private Function WorkspaceCatalogPayrollAllowed() As Boolean
        If Not WorkspaceCatalogItemAllowed(BarPayrollRun, Nothing) Then Return False
        Try
            Return PayrollLicenseAllowed(False)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prefers the group that links BarFatoraStore. Failing that, it picks the first group holding
    ''' an item whose resolved document type is Sales or Rof3, scanning groups and links in order.
    ''' </summary>
    Private Function FindWorkspaceStockDocumentsGroup() As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        If RibbonPageFatora Is Nothing Then Return Nothing

        If BarFatoraStore IsNot Nothing Then
            For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In RibbonPageFatora.Groups
                If group Is Nothing Then Continue For

                For Each link As DevExpress.XtraBars.BarItemLink In group.ItemLinks
                    If link IsNot Nothing AndAlso link.Item Is BarFatoraStore Then Return group
                Next
            Next
        End If

        For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In RibbonPageFatora.Groups
            If group Is Nothing Then Continue For

            For Each link As DevExpress.XtraBars.BarItemLink In group.ItemLinks
                Dim item = link.Item
                If item Is Nothing Then Continue For

                Dim documentCommand = TryCast(item.Tag, VelratoWorkspaceDocumentCommandInfo)
                Select Case SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(item.Name, documentCommand, 0)
                    Case BillKind.Sales, BillKind.Rof3
                        Return group
                End Select
            Next
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first item, in link order, that WorkspaceCatalogItemCanBeCommand accepts, or
    ''' Nothing.
    ''' </summary>
    Private Function WorkspaceCatalogFirstUsableItem(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As DevExpress.XtraBars.BarItem
        If group Is Nothing Then Return Nothing
        For Each link As DevExpress.XtraBars.BarItemLink In group.ItemLinks
            Dim item = link.Item
            If WorkspaceCatalogItemCanBeCommand(item, Nothing, link) Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Prefers the large image and falls back to the small one, which may also be Nothing.
    ''' </summary>
    Private Shared Function WorkspaceCatalogRasterImage(item As DevExpress.XtraBars.BarItem) As Image
        If item Is Nothing Then Return Nothing
        If item.ImageOptions.LargeImage IsNot Nothing Then Return item.ImageOptions.LargeImage
        Return item.ImageOptions.Image
    End Function

    ''' <summary>
    ''' The page text is used when it is not blank; otherwise the fallback is cleaned instead.
    ''' </summary>
    Private Shared Function WorkspaceCatalogPageCaption(page As DevExpress.XtraBars.Ribbon.RibbonPage, fallbackText As String) As String
        If page IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(page.Text) Then Return WorkspaceCatalogCleanCaption(page.Text)
        Return WorkspaceCatalogCleanCaption(fallbackText)
    End Function

    Private Shared Function WorkspaceCatalogGroupCaption(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup, fallbackText As String) As String
        If group IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(group.Text) Then Return WorkspaceCatalogCleanCaption(group.Text)
        Return WorkspaceCatalogCleanCaption(fallbackText)
    End Function

    ''' <summary>
    ''' Null becomes empty. Removes ampersand markers, turns CR and LF into spaces, trims, and
    ''' collapses runs of spaces. For example, "&amp;Sales" then CRLF then "Report" becomes "Sales
    ''' Report" and then "Sales Report".
    ''' </summary>
    Private Shared Function WorkspaceCatalogCleanCaption(value As String) As String
        Dim result = If(value, String.Empty).Replace("&", String.Empty).Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        While result.Contains("  ")
            result = result.Replace("  ", " ")
        End While
        Return result
    End Function

    ''' <summary>
    ''' Registers a form only once. When the form resolves no key, the owner form's key is used. A
    ''' form is stored even with an empty key, so later calls for it return early.
    ''' </summary>
    Private Sub RegisterWorkspaceLiteFormModule(frm As Form, Optional ownerForm As Form = Nothing)
        If Not UseSilaWorkspace OrElse frm Is Nothing OrElse _workspaceLiteFormModules.ContainsKey(frm) Then Return
        Dim moduleKey = ResolveWorkspaceLiteModuleKey(frm)
        If String.IsNullOrWhiteSpace(moduleKey) AndAlso ownerForm IsNot Nothing AndAlso Not ReferenceEquals(ownerForm, frm) Then
            moduleKey = ResolveWorkspaceLiteModuleKey(ownerForm)
        End If
        _workspaceLiteFormModules(frm) = If(moduleKey, String.Empty)
    End Sub

    Private Sub UnregisterWorkspaceLiteFormModule(frm As Form)
        If frm Is Nothing Then Return
        _workspaceLiteFormModules.Remove(frm)
    End Sub

    ''' <summary>
    ''' Lookup order: a stored non-blank key, then the key of an ISilaWorkspaceModuleRoot
    ''' definition, then the route of the form's workspace root. The home form and disposed forms
    ''' yield an empty key.
    ''' </summary>
    Private Function ResolveWorkspaceLiteModuleKey(frm As Form) As String
        If frm Is Nothing OrElse frm.IsDisposed OrElse ReferenceEquals(frm, _workspaceHomeForm) Then Return String.Empty

        Dim moduleKey As String = Nothing
        If _workspaceLiteFormModules.TryGetValue(frm, moduleKey) AndAlso Not String.IsNullOrWhiteSpace(moduleKey) Then Return moduleKey

        Dim moduleRoot = TryCast(frm, ISilaWorkspaceModuleRoot)
        If moduleRoot IsNot Nothing AndAlso moduleRoot.ModuleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(moduleRoot.ModuleDefinition.Key) Then
            Return moduleRoot.ModuleDefinition.Key
        End If

        Dim frameRoot = ResolveWorkspaceRoot(frm)
        Dim route = WorkspaceRouteForForm(frameRoot)
        If route IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(route.ModuleKey) Then
            Return route.ModuleKey
        End If

        Return String.Empty
    End Function

    Private Sub SyncWorkspaceLiteRibbonToForm(frm As Form)
        If Not UseSilaWorkspace OrElse RibbonControl1 Is Nothing Then Return

        Dim moduleKey = ResolveWorkspaceLiteModuleKey(frm)
        If String.IsNullOrWhiteSpace(moduleKey) Then Return
        ' Skips re-activation when this module is already active and the ribbon is hidden.
        If String.Equals(moduleKey, _workspaceLiteActiveModuleKey, StringComparison.OrdinalIgnoreCase) AndAlso MyBase.RibbonVisibility = DevExpress.XtraBars.Ribbon.RibbonVisibility.Hidden Then Return

        ActivateWorkspaceLiteModule(moduleKey)
    End Sub

    ''' <summary>
    ''' The module must exist, have commands and be authorized; otherwise the active key and the
    ''' ribbon stay unchanged.
    ''' </summary>
    Private Sub ActivateWorkspaceLiteModule(moduleKey As String)
        If Not UseSilaWorkspace OrElse RibbonControl1 Is Nothing OrElse String.IsNullOrWhiteSpace(moduleKey) Then Return

        moduleKey = NormalizeWorkspaceLiteModuleKey(moduleKey)

        Dim [module] As VelratoWorkspaceModuleDefinition = Nothing
        If Not WorkspaceModules.TryGetValue(moduleKey, [module]) OrElse [module] Is Nothing OrElse Not [module].HasCommands OrElse
           [module].Authorization Is Nothing OrElse Not [module].Authorization.ModuleAllowed Then Return

        ' Captures ribbon page visibility on the first activation, before any projection alters
        ' it.
        If _workspaceLitePageVisibility.Count = 0 Then CaptureWorkspaceLiteRibbonProjection()
        _workspaceLiteActiveModuleKey = moduleKey
        ApplyWorkspaceLiteRibbonProjection([module])
    End Sub

    ''' <summary>
    ''' Maps Tools to Settings, matching the merge that removes Tools from the module list.
    ''' </summary>
    Private Shared Function NormalizeWorkspaceLiteModuleKey(moduleKey As String) As String
        If String.Equals(moduleKey, "Tools", StringComparison.OrdinalIgnoreCase) Then
            Return "Settings"
        End If
        Return moduleKey
    End Function

End Class
