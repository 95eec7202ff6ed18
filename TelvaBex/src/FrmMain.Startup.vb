' Turns the main ribbon into a workspace catalog of module, group and command definitions, and
' works out the keys, owners and fallback images those definitions use. A page group becomes a
' group definition holding one command per qualifying link. Extra loose items go into a leading
' direct-commands group, and manager items that no ribbon page, caption bar or toolbar holds go
' into a separate Tools module. Every path filters items through WorkspaceCatalogItemCanBeCommand
' and WorkspaceCatalogItemAllowed. The shared _permissionLayoutOnly flag skips the security,
' permission and license checks so the full layout can be built regardless of the current user's
' rights.
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Builds a comparison key for an expected command. For example, page "PageA", group "GroupB"
    ''' and item "BarX" with document type 5 that allows multiple documents give
    ''' "PageA|GroupB|BarX:5:0:M". A missing page or group leaves its segment empty, as in
    ''' "|GroupB|BarX:5:0:S".
    ''' </summary>
    Private Function WorkspaceCatalogExpectedProjectionKey(ByVal expectedCommand As WorkspaceExpectedRibbonCommand) As String
        ' A missing command or source item yields an empty key, never an exception.
        If expectedCommand Is Nothing OrElse expectedCommand.SourceItem Is Nothing Then Return String.Empty

        Dim documentInfo = TryCast(expectedCommand.SourceItem.Tag, VelratoWorkspaceDocumentCommandInfo)
        Dim documentType = SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(expectedCommand.SourceItem.Name, documentInfo, 0)
        Dim allowMultiple = documentInfo IsNot Nothing AndAlso documentInfo.AllowMultiple
        ' The third segment is always the literal "0", matching the 0 passed to
        ' ResolveDocumentType. The last segment is "S" when there is no document info.
        Dim commandActualKey = String.Join(":", {
            expectedCommand.SourceItem.Name,
            documentType.ToString(Globalization.CultureInfo.InvariantCulture),
            "0",
            If(allowMultiple, "M", "S")
        })
        Return String.Join("|", {
            If(expectedCommand.SourcePage Is Nothing, String.Empty, expectedCommand.SourcePage.Name),
            If(expectedCommand.SourceGroup Is Nothing, String.Empty, expectedCommand.SourceGroup.Name),
            commandActualKey
        })
    End Function

    ''' <summary>
    ''' Applies the same group and page gates as BuildWorkspaceCatalogCommandGroup, but uses the
    ''' page passed in instead of looking up the group's owner page.
    ''' </summary>
    Private Function WorkspaceCatalogGroupAllowedForExpectation(ByVal sourceGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup, ByVal sourcePage As DevExpress.XtraBars.Ribbon.RibbonPage) As Boolean
        ' In layout-only mode, any existing group passes without permission checks.
        If _permissionLayoutOnly Then Return sourceGroup IsNot Nothing
        If sourceGroup Is Nothing OrElse Not IsWorkspaceRibbonGroupAvailable(sourceGroup) Then Return False
        If Not SecurityColumnAllowed(sourceGroup.Name, True) Then Return False
        If Not String.IsNullOrWhiteSpace(sourceGroup.Name) AndAlso Not VelratoModuleAccessService.PermissionAvailable(sourceGroup.Name) Then Return False
        If sourcePage IsNot Nothing AndAlso Not SecurityColumnAllowed(sourcePage.Name, True) Then Return False
        If sourcePage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(sourcePage.Name) AndAlso Not VelratoModuleAccessService.PermissionAvailable(sourcePage.Name) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Makes the same checks as WorkspaceCatalogItemCanBeCommand except for the exclusion set. Both
    ''' must change together, or expected and actual commands will disagree.
    ''' </summary>
    Private Function WorkspaceCatalogExpectedItemCanBeCommand(ByVal item As DevExpress.XtraBars.BarItem, ByVal sourceLink As DevExpress.XtraBars.BarItemLink) As Boolean
        If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Return False
        If Not TypeOf item Is DevExpress.XtraBars.BarButtonItem AndAlso Not TypeOf item Is DevExpress.XtraBars.BarCheckItem Then Return False
        If Not WorkspaceCatalogItemAllowed(item, sourceLink) Then Return False

        ' The link's display caption wins, and the item's own caption is the fallback when the
        ' cleaned link caption is empty. A caption that only repeats the item name, ignoring case,
        ' means the item has no real caption and is rejected.
        Dim caption = WorkspaceCatalogCleanCaption(If(sourceLink Is Nothing, item.Caption, sourceLink.DisplayCaption))
        If caption.Length = 0 Then caption = WorkspaceCatalogCleanCaption(item.Caption)
        Return caption.Length > 0 AndAlso Not String.Equals(caption, item.Name, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Maps specific command names to the module key that should own them; any other name,
    ''' including null, gives an empty string, meaning no preferred owner.
    ''' </summary>
    Private Shared Function WorkspaceCatalogPreferredOwner(ByVal commandKey As String) As String
        Select Case (If(commandKey, String.Empty)).Trim()
            Case "BarQaidMaly", "BarPayrollRun" : Return "Accounting"
            Case "BarCurrencySarf" : Return "ForeignCurrency"
            Case "BarFatoraGarmetraPayNo" : Return SalesModuleType
            Case "BarFatoraGarmetraShraNo" : Return PurchasesModuleType
            Case "BarFatoraEntaj" : Return ManufacturingModuleType
            Case "BarFatoraSarf", "BarFatoraEstelam" : Return InventoryModuleType
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Only the two inventory commands may also appear under a module other than their preferred
    ''' owner, and only when that module is the inventory module.
    ''' </summary>
    Private Shared Function WorkspaceCatalogAllowsContextualOwner(ByVal commandKey As String, ByVal moduleKey As String) As Boolean
        Select Case (If(commandKey, String.Empty)).Trim()
            Case "BarFatoraSarf", "BarFatoraEstelam"
                Return String.Equals(moduleKey, InventoryModuleType, StringComparison.OrdinalIgnoreCase)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Only the manufacturing module is gated by activity availability; every other key, including
    ''' null, is allowed.
    ''' </summary>
    Private Shared Function WorkspaceCatalogModuleActivityAllowed(ByVal moduleKey As String) As Boolean
        If String.Equals(moduleKey, ManufacturingModuleType, StringComparison.OrdinalIgnoreCase) Then
            Return VelratoModuleAccessService.ManufacturingActivityAvailable()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing when the group fails the gates or ends up with no commands, so callers treat
    ''' Nothing as "omit this group".
    ''' </summary>
    Private Function BuildWorkspaceCatalogCommandGroup(ByVal group As DevExpress.XtraBars.Ribbon.RibbonPageGroup, ByVal excludedItems As HashSet(Of String)) As VelratoWorkspaceCommandGroupDefinition
        ' These checks match WorkspaceCatalogGroupAllowedForExpectation, with the owner page
        ' resolved here.
        If Not _permissionLayoutOnly Then
            If group Is Nothing OrElse Not IsWorkspaceRibbonGroupAvailable(group) Then Return Nothing
            If Not SecurityColumnAllowed(group.Name, True) Then Return Nothing
            If Not String.IsNullOrWhiteSpace(group.Name) AndAlso Not VelratoModuleAccessService.PermissionAvailable(group.Name) Then Return Nothing
            Dim ownerPage = WorkspaceCatalogOwnerPage(group)
            If ownerPage IsNot Nothing AndAlso Not SecurityColumnAllowed(ownerPage.Name, True) Then Return Nothing
            If ownerPage IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ownerPage.Name) AndAlso Not VelratoModuleAccessService.PermissionAvailable(ownerPage.Name) Then Return Nothing
        End If
        ' Needed separately because layout-only mode skips the null check above.
        If group Is Nothing Then Return Nothing

        Dim definition As New VelratoWorkspaceCommandGroupDefinition With {
            .Key = group.Name,
            .Caption = WorkspaceCatalogGroupCaption(group, String.Empty),
            .SourceGroupName = group.Name,
            .DisplayOrder = WorkspaceCatalogGroupOrder(group),
            .SourceGroup = group
        }

        ' A name already added in this group is skipped, so an item linked twice yields one
        ' command.
        Dim usedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim order = 0
        For Each link As DevExpress.XtraBars.BarItemLink In group.ItemLinks
            Dim item = link.Item
            ' Rejected links still advance order, so ItemOrder keeps ribbon positions. For links
            ' A, rejected B and C, A gets 0 and C gets 2.
            If Not WorkspaceCatalogItemCanBeCommand(item, excludedItems, link) Then
                order += 1
                Continue For
            End If
            ' A duplicate link neither adds a command nor advances order.
            If usedKeys.Add(item.Name) Then
                definition.Commands.Add(CreateWorkspaceCatalogCommand(item, definition.Caption, order, link))
                order += 1
            End If
        Next

        If definition.Commands.Count = 0 Then Return Nothing
        Return definition
    End Function

    ''' <summary>
    ''' Adds loose items as a synthetic group placed ahead of the module's existing groups.
    ''' </summary>
    Private Sub AddWorkspaceCatalogExtraItems(ByVal definition As VelratoWorkspaceModuleDefinition, ByVal extraItems As IEnumerable(Of DevExpress.XtraBars.BarItem), ByVal excludedItems As HashSet(Of String))
        If definition Is Nothing OrElse extraItems Is Nothing Then Return

        ' Seeded with every key already in the module, so an extra item that already sits in a
        ' real group is not added twice.
        Dim usedKeys = New HashSet(Of String)(definition.Groups.SelectMany(Function(group) group.Commands).Where(Function(command) command IsNot Nothing).Select(Function(command) command.Key), StringComparer.OrdinalIgnoreCase)
        Dim insertedGroup As New VelratoWorkspaceCommandGroupDefinition With {
            .Key = definition.Key & "_DirectCommands",
            .Caption = definition.Caption,
            .SourceGroupName = definition.Key & "_DirectCommands",
            .DisplayOrder = -1
        }
        ' Unlike group building, order counts only accepted items, so these commands are numbered
        ' 0, 1, 2 with no gaps.
        Dim order = 0
        For Each item In extraItems
            If WorkspaceCatalogItemCanBeCommand(item, excludedItems, Nothing) AndAlso usedKeys.Add(item.Name) Then
                insertedGroup.Commands.Add(CreateWorkspaceCatalogCommand(item, insertedGroup.Caption, order, Nothing))
                order += 1
            End If
        Next

        ' An empty direct-commands group is never inserted.
        If insertedGroup.Commands.Count > 0 Then definition.Groups.Insert(0, insertedGroup)
    End Sub

    ''' <summary>
    ''' Caption, style, enabled state, document info and images are resolved here so consumers can
    ''' use the definition without reading the ribbon.
    ''' </summary>
    Private Function CreateWorkspaceCatalogCommand(ByVal item As DevExpress.XtraBars.BarItem, ByVal groupCaption As String, ByVal itemOrder As Integer, ByVal sourceLink As DevExpress.XtraBars.BarItemLink) As VelratoWorkspaceCommandDefinition
        Dim caption = If(sourceLink Is Nothing, String.Empty, sourceLink.DisplayCaption)
        If String.IsNullOrWhiteSpace(caption) Then caption = item.Caption
        caption = WorkspaceCatalogCleanCaption(caption)

        ' A link's style of Default falls back to the item's own style.
        Dim ribbonStyle = If(sourceLink Is Nothing, item.RibbonStyle, sourceLink.ActualRibbonStyle)
        If ribbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Default Then ribbonStyle = item.RibbonStyle
        Dim allowed = WorkspaceCatalogItemAllowed(item, sourceLink)
        ' A command that is not allowed is always disabled. The enabled rules duplicate
        ' WorkspaceCatalogItemEnabled and must stay in step with it.
        Dim enabled = False
        If allowed Then
            If String.Equals(item.Name, "BarReportStudio", StringComparison.OrdinalIgnoreCase) Then
                enabled = True
            Else
                ' When a ribbon state snapshot exists, the captured enabled state is used instead
                ' of the live one, and the link can only narrow the result further.
                enabled = If(WorkspaceRibbonStateCaptured, GetWorkspaceCapturedItemEnabled(item), item.Enabled)
                If sourceLink IsNot Nothing Then enabled = enabled AndAlso sourceLink.Enabled
            End If
        End If
        Dim documentInfo = TryCast(item.Tag, VelratoWorkspaceDocumentCommandInfo)
        ' No ribbon item carries its document in its Tag: a document command's type comes from its name.
        If documentInfo Is Nothing AndAlso SilaWorkspaceDocumentCommandResolver.IsDocumentCommand(item.Name) Then documentInfo = New VelratoWorkspaceDocumentCommandInfo With {.DocumentType = SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(item.Name)}

        ' The fallback icon is chosen only when the item has neither an SVG nor a raster image, so
        ' a raster-only item keeps a null SVG.
        Dim svg = item.ImageOptions.SvgImage
        Dim raster = WorkspaceCatalogRasterImage(item)
        If svg Is Nothing AndAlso raster Is Nothing Then
            svg = WorkspaceCatalogFallbackSvg(item)
        End If

        Return New VelratoWorkspaceCommandDefinition With {
            .Key = item.Name,
            .Caption = caption,
            .DisplayCaption = caption,
            .Description = WorkspaceCatalogCleanCaption(groupCaption),
            .SvgImage = svg,
            .RasterImage = raster,
            .SourceItem = item,
            .ItemOrder = itemOrder,
            .RibbonStyle = ribbonStyle,
            .BeginGroup = sourceLink IsNot Nothing AndAlso sourceLink.BeginGroup,
            .Allowed = allowed,
            .Enabled = enabled,
            .DocumentInfo = documentInfo,
            .BaseDocumentType = SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(item.Name, documentInfo, 0)
        }
    End Function

    Private Function WorkspaceCatalogFallbackSvg(ByVal item As DevExpress.XtraBars.BarItem) As DevExpress.Utils.Svg.SvgImage
        If WorkspaceCatalogFallbackItemIsDocumentCommand(item) Then
            Return If(BarSheet Is Nothing, Nothing, BarSheet.ImageOptions.SvgImage)
        End If

        If WorkspaceCatalogFallbackItemIsReportCommand(item) Then
            Return If(BarFatoraHaraka Is Nothing, Nothing, BarFatoraHaraka.ImageOptions.SvgImage)
        End If

        Return If(BarItem Is Nothing, Nothing, BarItem.ImageOptions.SvgImage)
    End Function

    ''' <summary>
    ''' An item counts as a document command when its resolved document type is positive.
    ''' </summary>
    Private Shared Function WorkspaceCatalogFallbackItemIsDocumentCommand(ByVal item As DevExpress.XtraBars.BarItem) As Boolean
        If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Return False
        Dim documentInfo = TryCast(item.Tag, VelratoWorkspaceDocumentCommandInfo)
        Return SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(item.Name, documentInfo, 0) > 0
    End Function

    Private Shared Function WorkspaceCatalogFallbackItemIsReportCommand(ByVal item As DevExpress.XtraBars.BarItem) As Boolean
        If item Is Nothing Then Return False

        Dim itemName = (If(item.Name, String.Empty)).Trim()
        If itemName.Length = 0 Then Return False

        ' "Reports" needs its own check because a name such as "BarSalesReports" does not end with
        ' "Report".
        Return itemName.EndsWith("Haraka", StringComparison.OrdinalIgnoreCase) OrElse
               itemName.EndsWith("Report", StringComparison.OrdinalIgnoreCase) OrElse
               itemName.EndsWith("Reports", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Rejects unnamed, excluded or not allowed items, items that are neither button nor check
    ''' items, and items without a caption distinct from their name.
    ''' </summary>
    Private Function WorkspaceCatalogItemCanBeCommand(ByVal item As DevExpress.XtraBars.BarItem, ByVal excludedItems As HashSet(Of String), Optional ByVal sourceLink As DevExpress.XtraBars.BarItemLink = Nothing) As Boolean
        If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Return False
        If excludedItems IsNot Nothing AndAlso excludedItems.Contains(item.Name) Then Return False
        If Not TypeOf item Is DevExpress.XtraBars.BarButtonItem AndAlso Not TypeOf item Is DevExpress.XtraBars.BarCheckItem Then Return False
        If Not WorkspaceCatalogItemAllowed(item, sourceLink) Then Return False

        Dim caption = WorkspaceCatalogCleanCaption(If(sourceLink Is Nothing, item.Caption, sourceLink.DisplayCaption))
        If caption.Length = 0 Then caption = WorkspaceCatalogCleanCaption(item.Caption)
        If caption.Length = 0 OrElse String.Equals(caption, item.Name, StringComparison.OrdinalIgnoreCase) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The order matters: layout-only mode accepts any item before any name-based rule runs.
    ''' </summary>
    Private Function WorkspaceCatalogItemAllowed(ByVal item As DevExpress.XtraBars.BarItem, ByVal sourceLink As DevExpress.XtraBars.BarItemLink) As Boolean
        If item Is Nothing Then Return False
        If _permissionLayoutOnly Then Return True
        ' Report Studio is decided only by its own availability and skips the visibility, security
        ' and license checks.
        If String.Equals(item.Name, "BarReportStudio", StringComparison.OrdinalIgnoreCase) Then Return ReportStudioCommandAvailable()
        If GetWorkspaceRibbonItemVisibilityForUse(item) = DevExpress.XtraBars.BarItemVisibility.Never Then Return False
        ' This comparison is case-sensitive, unlike the Report Studio check. The CRM item needs
        ' CRM availability plus permission and skips the security column and license checks.
        If item.Name = "BarCRM" Then Return SilaCrmDesktop.Available() AndAlso VelratoModuleAccessService.PermissionAvailable(item.Name)
        If Not String.IsNullOrWhiteSpace(item.Name) AndAlso Not SecurityColumnAllowed(item.Name, True) Then Return False
        If Not String.IsNullOrWhiteSpace(item.Name) AndAlso Not VelratoModuleAccessService.PermissionAvailable(item.Name) Then Return False
        ' A license check that throws counts as not allowed instead of stopping catalog building.
        Try
            If Not String.IsNullOrWhiteSpace(item.Name) AndAlso Not PermissionLicenseAllowed(item.Name, False) Then Return False
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Report Studio is enabled whenever it is allowed. Any other item uses the captured or live
    ''' state, narrowed by its link.
    ''' </summary>
    Private Function WorkspaceCatalogItemEnabled(ByVal item As DevExpress.XtraBars.BarItem, ByVal sourceLink As DevExpress.XtraBars.BarItemLink) As Boolean
        If Not WorkspaceCatalogItemAllowed(item, sourceLink) Then Return False
        If String.Equals(item.Name, "BarReportStudio", StringComparison.OrdinalIgnoreCase) Then
            ' Report Studio remains clickable even when the workspace ribbon snapshot disabled it.
            Return True
        End If

        Dim enabled = If(WorkspaceRibbonStateCaptured, GetWorkspaceCapturedItemEnabled(item), item.Enabled)
        If sourceLink IsNot Nothing Then enabled = enabled AndAlso sourceLink.Enabled
        Return enabled
    End Function

    ''' <summary>
    ''' Collects Manager items that appear nowhere else into a Tools module. claimedUngroupedItems
    ''' must not be Nothing because it is read without a null check.
    ''' </summary>
    Private Sub AddWorkspaceCatalogToolsModule(ByVal modules As List(Of VelratoWorkspaceModuleDefinition), ByVal pages As IEnumerable(Of DevExpress.XtraBars.Ribbon.RibbonPage), ByVal claimedUngroupedItems As HashSet(Of String))
        If RibbonControl1.Manager Is Nothing Then Return

        ' Items linked from any group of the given pages count as placed and are left out of
        ' Tools.
        Dim claimedItems = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If pages IsNot Nothing Then
            For Each page In pages
                If page Is Nothing Then Continue For
                For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
                    For Each link As DevExpress.XtraBars.BarItemLink In group.ItemLinks
                        If link.Item IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(link.Item.Name) Then claimedItems.Add(link.Item.Name)
                    Next
                Next
            Next
        End If

        ' Caption bar and quick access toolbar items are also already visible, so they are claimed
        ' too.
        For Each link As DevExpress.XtraBars.BarItemLink In RibbonControl1.CaptionBarItemLinks
            If link.Item IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(link.Item.Name) Then claimedItems.Add(link.Item.Name)
        Next
        For Each link As DevExpress.XtraBars.BarItemLink In RibbonControl1.Toolbar.ItemLinks
            If link.Item IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(link.Item.Name) Then claimedItems.Add(link.Item.Name)
        Next

        Dim commandItems As New List(Of DevExpress.XtraBars.BarItem)
        For Each item As DevExpress.XtraBars.BarItem In RibbonControl1.Manager.Items
            If item Is Nothing OrElse claimedItems.Contains(item.Name) OrElse claimedUngroupedItems.Contains(item.Name) Then Continue For
            If Not WorkspaceCatalogItemCanBeCommand(item, Nothing, Nothing) Then Continue For
            ' Tools commands need a real image; unlike group commands, no fallback icon is used.
            If item.ImageOptions.SvgImage Is Nothing AndAlso WorkspaceCatalogRasterImage(item) Is Nothing Then Continue For
            commandItems.Add(item)
        Next

        ' No module is added when nothing qualifies, which also keeps commandItems(0) below safe.
        If commandItems.Count = 0 Then Return
        ' The first collected item and the fixed key, caption texts and item list are passed to
        ' AddWorkspaceCatalogModule.
        AddWorkspaceCatalogModule(modules, "Tools", "أدوات العمل", "الموارد والإدارة", commandItems(0),
                                  Nothing, Enumerable.Empty(Of DevExpress.XtraBars.Ribbon.RibbonPageGroup)(), Nothing, Nothing,
                                  commandItems, Nothing)
    End Sub

End Class
