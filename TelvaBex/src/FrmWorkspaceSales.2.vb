' Turns a sheets table and the workspace commands into ribbon pages, groups and buttons for each
' document type, in two stages. CreateDocumentRibbonProjection only reads data and builds a
' snapshot. CommitDocumentRibbonProjection then applies that snapshot to ribbonSalesCommands
' inside a batched update, rebuilds the extra command buttons on pageSalesMore and reconciles page
' visibility. Sheet and fallback buttons are kept in per-form lists and reused by a name key
' across commits, and any whose key is not produced again are removed. Module command buttons are
' torn down and recreated on every commit.
Imports System.Globalization
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports Microsoft.VisualBasic
Partial Public Class FrmWorkspaceSales
    Inherits DevExpress.XtraEditors.XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule, ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Builds a snapshot without touching any ribbon control, with one page projection per owned
    ''' document type. The ribbon is changed later by CommitDocumentRibbonProjection. The request
    ''' version and scope identity are only copied into the snapshot for the caller to match
    ''' against.
    ''' </summary>
    Private Function CreateDocumentRibbonProjection(sheets As DataTable, requestVersion As Integer, scopeIdentity As String) As VelratoWorkspaceDocumentRibbonProjectionSnapshot
        Dim snapshot = New VelratoWorkspaceDocumentRibbonProjectionSnapshot() With {
            .ModuleKey = If(InvoiceProfile Is Nothing, String.Empty, InvoiceProfile.ModuleKey),
            .ScopeIdentity = If(scopeIdentity, String.Empty),
            .RequestVersion = requestVersion
        }

        Dim documentTypes = VelratoWorkspaceDocumentModuleOwnershipPolicy.NormalizeOwnedDocumentTypes(InvoiceProfile)
        ' The loop stops at whichever count is smaller. With 4 document pages and 6 owned types,
        ' only 4 projections are built and the extra types are dropped. With 6 pages and 3 types,
        ' ApplyDocumentRibbonProjection hides pages 3 to 5.
        For index = 0 To Math.Min(GetDocumentPages().Length, documentTypes.Length) - 1
            Dim documentType = documentTypes(index)
            Dim workspaceCommand = GetWorkspaceCommand(documentType)
            Dim catalogCommand = GetCatalogDocumentCommand(documentType)

            Dim projection = New VelratoWorkspaceDocumentPageProjection() With {
                .DocumentType = documentType,
                .Command = workspaceCommand
            }

            ' The filter reads like "DocumentType=5", with rows sorted by SheetID, and the
            ' invariant culture keeps the number format stable. With no table, an empty array
            ' stands in, so every later length check sees zero rows.
            Dim dataRows = If(sheets Is Nothing, New DataRow(-1) {}, sheets.Select("DocumentType=" & documentType.ToString(CultureInfo.InvariantCulture), "SheetID"))
            Dim isVisibleCommand = workspaceCommand IsNot Nothing AndAlso workspaceCommand.Visible
            Dim canUseFallback = workspaceCommand IsNot Nothing AndAlso workspaceCommand.CanUseAsStandaloneCommand
            ' When the policy refuses, the page gets only the fallback document name, with no
            ' sheets and no fallback command.
            If SilaWorkspaceDocumentSourceProjectionPolicy.CanProjectDocumentSource(isVisibleCommand, canUseFallback, dataRows.Length) Then
                For Each row In dataRows
                    projection.Sheets.Add(New VelratoWorkspaceDocumentSheetProjection() With {
                        .SheetID = Convert.ToInt32(row("SheetID"), CultureInfo.InvariantCulture),
                        .SheetName = Convert.ToString(row("SheetName"), CultureInfo.InvariantCulture).Trim()
                    })
                Next

                ' A catalog command is attached only when no sheet rows were projected, the policy
                ' allows a standalone fallback and the catalog command itself is allowed.
                If projection.Sheets.Count = 0 AndAlso SilaWorkspaceDocumentSourceProjectionPolicy.CanUseStandaloneFallback(isVisibleCommand, canUseFallback) Then
                    If catalogCommand IsNot Nothing AndAlso catalogCommand.Allowed Then
                        projection.FallbackCommand = catalogCommand
                    End If
                End If

                ' The caption is chosen in order: the DocumentTypeName column of the first sheet
                ' row, then the trimmed workspace command caption, then the fallback name. A
                ' missing column or no rows skips the first source.
                Dim documentCaption = If(dataRows.Length = 0 OrElse Not dataRows(0).Table.Columns.Contains("DocumentTypeName"), String.Empty, Convert.ToString(dataRows(0)("DocumentTypeName"), CultureInfo.InvariantCulture).Trim())
                If documentCaption.Length = 0 AndAlso Not String.IsNullOrWhiteSpace(workspaceCommand.Caption) Then
                    documentCaption = workspaceCommand.Caption.Trim()
                End If

                If documentCaption.Length = 0 Then
                    documentCaption = GetFallbackDocumentName(documentType)
                End If

                projection.Caption = documentCaption
            Else
                projection.Caption = GetFallbackDocumentName(documentType)
            End If

            snapshot.Pages.Add(projection)
        Next

        ' The snapshot is marked complete only after every page has been added. Commit ignores
        ' snapshots that lack this flag.
        snapshot.IsComplete = True
        Return snapshot
    End Function

    ''' <summary>
    ''' Applies a finished snapshot. _changingPage is saved and set for the whole update, then
    ''' restored to its previous value rather than False, so a commit nested in another page change
    ''' keeps the outer flag. The ribbon's update and layout are suspended around all three steps,
    ''' and the Finally block resumes them even if a step throws.
    ''' </summary>
    Private Sub CommitDocumentRibbonProjection(projection As VelratoWorkspaceDocumentRibbonProjectionSnapshot)
        If projection Is Nothing OrElse Not projection.IsComplete Then
            Return
        End If

        Dim previousChangingPage = _changingPage
        _changingPage = True
        ribbonSalesCommands.Manager.BeginUpdate()
        ribbonSalesCommands.SuspendLayout()
        Try
            ' The order matters: ReconcileRibbonVisibility reads _availableDocumentPages, which
            ' this call fills.
            ApplyDocumentRibbonProjection(projection)
            BuildAdditionalCommands()
            ReconcileRibbonVisibility()
        Finally
            ribbonSalesCommands.ResumeLayout(True)
            ribbonSalesCommands.Manager.EndUpdate()
            _changingPage = previousChangingPage
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the document pages from the snapshot. The page, document group and report group
    ''' arrays are indexed together by page position, so they are expected to be parallel. The
    ''' caption, page-type and available-page caches are rebuilt from empty on each call.
    ''' </summary>
    Private Sub ApplyDocumentRibbonProjection(projection As VelratoWorkspaceDocumentRibbonProjectionSnapshot)
        _documentCaptions.Clear()
        _pageDocumentTypes.Clear()
        _availableDocumentPages.Clear()

        Dim documentPages = GetDocumentPages()
        Dim documentGroups = GetDocumentGroups()
        Dim reportGroups = GetDocumentReportGroups()
        Dim activeSheetItemKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim activeFallbackItemKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For pageIndex = 0 To documentPages.Length - 1
            Dim page = documentPages(pageIndex)
            Dim documentGroup = documentGroups(pageIndex)
            Dim reportGroup = reportGroups(pageIndex)

            ' Pages with no projection at their position are hidden along with both of their
            ' groups.
            If pageIndex >= projection.Pages.Count Then
                page.Visible = False
                documentGroup.Visible = False
                reportGroup.Visible = False
                Continue For
            End If

            Dim pageProjection = projection.Pages(pageIndex)
            Dim workspaceCommand = pageProjection.Command
            Dim documentType = pageProjection.DocumentType
            _pageDocumentTypes(page) = documentType
            ' A page is shown only if its command exists, is visible and the projection reports an
            ' executable target. The report group also needs CanOpenReport.
            Dim isVisibleCommand = workspaceCommand IsNot Nothing AndAlso workspaceCommand.Visible AndAlso pageProjection.HasExecutableTarget
            page.Visible = isVisibleCommand
            documentGroup.Visible = isVisibleCommand
            reportGroup.Visible = isVisibleCommand AndAlso CanOpenReport

            If Not isVisibleCommand Then
                Continue For
            End If

            _availableDocumentPages.Add(page)
            Dim documentCaption = If(String.IsNullOrWhiteSpace(pageProjection.Caption), GetFallbackDocumentName(pageProjection.DocumentType), pageProjection.Caption.Trim())
            _documentCaptions(documentType) = documentCaption
            page.Text = documentCaption

            ' An SVG icon wins. A raster icon clears any SVG first so that it shows. With neither,
            ' the page keeps whatever image it already had.
            If workspaceCommand.SvgImage IsNot Nothing Then
                page.ImageOptions.SvgImage = workspaceCommand.SvgImage
            ElseIf workspaceCommand.RasterImage IsNot Nothing Then
                page.ImageOptions.SvgImage = Nothing
                page.ImageOptions.Image = workspaceCommand.RasterImage
            End If

            page.ImageOptions.SvgImageSize = New Size(18, 18)

            ' The document group caption is the document caption with a fixed Arabic prefix.
            documentGroup.Text = "دفاتر " & documentCaption

            For Each sheet In pageProjection.Sheets
                ' The key identifies the button across commits. For example, document type 3 and
                ' sheet 12 give "barWorkspaceInvoiceSheet3_12". Recording it as active keeps
                ' RemoveStaleItems from removing the button.
                Dim sheetItemKey = "barWorkspaceInvoiceSheet" & pageProjection.DocumentType.ToString(CultureInfo.InvariantCulture) & "_" & sheet.SheetID.ToString(CultureInfo.InvariantCulture)
                activeSheetItemKeys.Add(sheetItemKey)
                Dim sheetButton = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetButtons, sheetItemKey)
                If sheetButton Is Nothing Then
                    ' A new item takes MaxItemId + 1 as its Id, and MaxItemId is then moved past
                    ' it. If MaxItemId is 40, the button gets Id 41 and MaxItemId becomes 42.
                    sheetButton = New BarButtonItem() With {
                        .Id = ribbonSalesCommands.MaxItemId + 1,
                        .Name = sheetItemKey,
                        .LargeWidth = 100,
                        .RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
                    }
                    ribbonSalesCommands.MaxItemId = sheetButton.Id + 1
                    AddHandler sheetButton.ItemClick, AddressOf SheetButton_ItemClick
                    ribbonSalesCommands.Items.Add(sheetButton)
                    _generatedSheetButtons.Add(sheetButton)
                End If

                sheetButton.Caption = sheet.SheetName
                ' The tag is refreshed on every commit, even for reused buttons.
                ' SheetButton_ItemClick reads it back to run the sheet.
                sheetButton.Tag = New SalesSheetCommand() With {
                    .DocumentType = pageProjection.DocumentType,
                    .SheetID = sheet.SheetID,
                    .SheetName = sheet.SheetName,
                    .AllowMultiple = workspaceCommand.AllowMultiple
                }
                sheetButton.Enabled = workspaceCommand.Enabled
                sheetButton.Visibility = BarItemVisibility.Always
                ' The icon comes from the workspace command first (SVG, then raster) and otherwise
                ' from the module definition. A reused button with no source keeps its old image.
                If workspaceCommand.SvgImage IsNot Nothing Then
                    sheetButton.ImageOptions.SvgImage = workspaceCommand.SvgImage
                ElseIf workspaceCommand.RasterImage IsNot Nothing Then
                    sheetButton.ImageOptions.SvgImage = Nothing
                    sheetButton.ImageOptions.Image = workspaceCommand.RasterImage
                ElseIf ModuleDefinition IsNot Nothing Then
                    sheetButton.ImageOptions.SvgImage = ModuleDefinition.SvgImage
                    If ModuleDefinition.SvgImage Is Nothing Then
                        sheetButton.ImageOptions.Image = ModuleDefinition.RasterImage
                    End If
                End If
                ' Resetting the SVG size lets sheet buttons use the default size rather than the
                ' 18 by 18 used for pages.
                sheetButton.ImageOptions.SvgImageSize = Size.Empty
                ' Links the button into this page's document group. The whole document group array
                ' is passed along with the target group.
                SilaWorkspaceDynamicRibbonManager.MoveItemLink(documentGroups, documentGroup, sheetButton)
            Next

            ' A fallback button appears only for a page with no sheets and a fallback command. Its
            ' key has only the type, for example "barWorkspaceInvoiceFallback3".
            If pageProjection.Sheets.Count = 0 AndAlso pageProjection.FallbackCommand IsNot Nothing Then
                Dim fallbackItemKey = "barWorkspaceInvoiceFallback" & pageProjection.DocumentType.ToString(CultureInfo.InvariantCulture)
                activeFallbackItemKeys.Add(fallbackItemKey)
                Dim fallbackButton = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedDocumentFallbackButtons, fallbackItemKey)
                If fallbackButton Is Nothing Then
                    fallbackButton = New BarButtonItem() With {
                        .Id = ribbonSalesCommands.MaxItemId + 1,
                        .Name = fallbackItemKey,
                        .LargeWidth = 100,
                        .RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.All
                    }
                    ribbonSalesCommands.MaxItemId = fallbackButton.Id + 1
                    ' Fallback buttons share the module command click handler, which receives the
                    ' fallback command through Tag.
                    AddHandler fallbackButton.ItemClick, AddressOf AdditionalCommand_ItemClick
                    ribbonSalesCommands.Items.Add(fallbackButton)
                    _generatedDocumentFallbackButtons.Add(fallbackButton)
                End If

                fallbackButton.Caption = pageProjection.FallbackCommand.Caption
                fallbackButton.Tag = pageProjection.FallbackCommand
                fallbackButton.Enabled = pageProjection.FallbackCommand.Enabled
                fallbackButton.Visibility = BarItemVisibility.Always
                fallbackButton.ImageOptions.SvgImage = pageProjection.FallbackCommand.SvgImage
                If pageProjection.FallbackCommand.SvgImage Is Nothing Then
                    fallbackButton.ImageOptions.Image = pageProjection.FallbackCommand.RasterImage
                End If
                SilaWorkspaceDynamicRibbonManager.MoveItemLink(documentGroups, documentGroup, fallbackButton)
            End If
        Next

        ' Runs after every page is processed, so the active key sets are complete. Each detach
        ' callback unhooks the click handler matching that kind of button.
        SilaWorkspaceDynamicRibbonManager.RemoveStaleItems(
            ribbonSalesCommands,
            _generatedSheetButtons,
            activeSheetItemKeys,
            documentGroups,
            AddressOf DetachGeneratedSheetButton)
        SilaWorkspaceDynamicRibbonManager.RemoveStaleItems(
            ribbonSalesCommands,
            _generatedDocumentFallbackButtons,
            activeFallbackItemKeys,
            documentGroups,
            AddressOf DetachGeneratedFallbackButton)
    End Sub

    ''' <summary>
    ''' RemoveHandler must name the same handler AddHandler used, so sheet and fallback buttons each
    ''' get their own detach method.
    ''' </summary>
    Private Sub DetachGeneratedSheetButton(item As BarButtonItem)
        If item IsNot Nothing Then
            RemoveHandler item.ItemClick, AddressOf SheetButton_ItemClick
        End If
    End Sub

    Private Sub DetachGeneratedFallbackButton(item As BarButtonItem)
        If item IsNot Nothing Then
            RemoveHandler item.ItemClick, AddressOf AdditionalCommand_ItemClick
        End If
    End Sub

    ''' <summary>
    ''' Unlike sheet buttons, module command buttons are never reused: the clear at the start
    ''' removes and disposes them and their groups, then rebuilds them from ModuleDefinition. When
    ''' there is no definition or no groups, the clear leaves pageSalesMore hidden.
    ''' </summary>
    Private Sub BuildAdditionalCommands()
        ClearGeneratedModuleButtons()

        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then
            Return
        End If

        Dim activeCommandItemKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If CanOpenReport Then
            If InvoiceProfile.DashboardMode = VelratoWorkspaceDashboardMode.Sales OrElse InvoiceProfile.DashboardMode = VelratoWorkspaceDashboardMode.Purchases Then
                activeCommandItemKeys.Add("BarFatoraHaraka")
            End If
        End If

        If WorkspaceRibbonCommands IsNot Nothing Then
            For Each workspaceCommand In WorkspaceRibbonCommands
                If workspaceCommand Is Nothing OrElse String.IsNullOrWhiteSpace(workspaceCommand.SourceBarItemName) Then
                    Continue For
                End If

                activeCommandItemKeys.Add(workspaceCommand.SourceBarItemName)
            Next
        End If

        For Each groupDefinition In ModuleDefinition.Groups.Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).SelectMany(Function(group) group.Commands).Where(Function(commandDefinition) commandDefinition IsNot Nothing AndAlso commandDefinition.SourceItem IsNot Nothing AndAlso commandDefinition.DocumentInfo IsNot Nothing AndAlso commandDefinition.DocumentInfo.DocumentType > 0)
            activeCommandItemKeys.Add(groupDefinition.SourceItem.Name)
        Next

        ' A source item is added only once across all groups. The first occurrence wins, ordered
        ' by group DisplayOrder and then command ItemOrder.
        Dim sharedCommandItemKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each groupDefinition In ModuleDefinition.Groups.
                Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
                OrderBy(Function(group) group.DisplayOrder)
            ' A command is kept when it has a source item, is allowed, and either has
            ' InvoiceTypeValue 0 or matches the profile's invoice type.
            Dim commandDefinitions = groupDefinition.Commands.
                    Where(Function(commandDefinition) commandDefinition IsNot Nothing AndAlso commandDefinition.SourceItem IsNot Nothing AndAlso commandDefinition.Allowed AndAlso (commandDefinition.InvoiceTypeValue = 0 OrElse commandDefinition.InvoiceTypeValue = InvoiceProfile.InvoiceType)).
                    OrderBy(Function(commandDefinition) commandDefinition.ItemOrder).
                    ToList()

            ' Groups that end up with no commands after filtering get no ribbon group.
            If commandDefinitions.Count = 0 Then
                Continue For
            End If

            ' Group names count up from the generated groups, for example
            ' "groupWorkspaceInvoice_0" first. An empty caption falls back to the module caption.
            Dim moduleGroup As New DevExpress.XtraBars.Ribbon.RibbonPageGroup() With {
                .Name = "groupWorkspaceInvoice_" & _generatedModuleGroups.Count.ToString(CultureInfo.InvariantCulture),
                .Text = If(String.IsNullOrWhiteSpace(groupDefinition.Caption), InvoiceProfile.ModuleCaption, groupDefinition.Caption.Trim())
            }
            pageSalesMore.Groups.Add(moduleGroup)
            _generatedModuleGroups.Add(moduleGroup)

            For Each commandDefinition In commandDefinitions
                ' HashSet.Add returns False for a name already placed, so duplicates are skipped.
                ' The set's count after adding names the button, so the first button is
                ' "barWorkspaceInvoiceCommand1".
                If Not sharedCommandItemKeys.Add(commandDefinition.SourceItem.Name) Then
                    Continue For
                End If

                Dim moduleButton As New BarButtonItem() With {
                    .Caption = commandDefinition.Caption,
                    .Id = ribbonSalesCommands.MaxItemId + 1,
                    .Name = "barWorkspaceInvoiceCommand" & sharedCommandItemKeys.Count.ToString(CultureInfo.InvariantCulture),
                    .LargeWidth = 100,
                    .RibbonStyle = VelratoWorkspaceRibbonReducePolicy.AllowAllSizes(commandDefinition.RibbonStyle),
                    .Enabled = commandDefinition.Enabled,
                    .Tag = commandDefinition
                }
                ribbonSalesCommands.MaxItemId = moduleButton.Id + 1
                moduleButton.ImageOptions.SvgImage = commandDefinition.SvgImage
                If commandDefinition.SvgImage Is Nothing Then
                    moduleButton.ImageOptions.Image = commandDefinition.RasterImage
                End If
                AddHandler moduleButton.ItemClick, AddressOf AdditionalCommand_ItemClick
                ribbonSalesCommands.Items.Add(moduleButton)
                Dim commandLink = moduleGroup.ItemLinks.Add(moduleButton)
                commandLink.BeginGroup = commandDefinition.BeginGroup
                VelratoWorkspaceRibbonReducePolicy.ApplyLinkStyle(commandLink, commandDefinition.RibbonStyle)
                _generatedModuleButtons.Add(moduleButton)
            Next
        Next

        ' The static groupSalesMore stays hidden in favor of the generated groups. The page
        ' caption gets a fixed Arabic prefix and takes its icon from the first generated button
        ' that has an image.
        groupSalesMore.Visible = False
        pageSalesMore.Text = "عمليات " & InvoiceProfile.ModuleCaption
        ApplyGeneratedPageIcon(pageSalesMore, _generatedModuleButtons)
    End Sub

    ''' <summary>
    ''' The general ribbon pass runs first. Then any document page not recorded as available by
    ''' ApplyDocumentRibbonProjection is hidden, with its report group. Only after that are the
    ''' selected page corrected and the reduce policy applied, so both see the final visibility.
    ''' </summary>
    Private Sub ReconcileRibbonVisibility()
        SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(ribbonSalesCommands, True)

        Dim documentPages = GetDocumentPages()
        Dim reportGroups = GetDocumentReportGroups()
        For pageIndex = 0 To documentPages.Length - 1
            If _availableDocumentPages.Contains(documentPages(pageIndex)) Then
                Continue For
            End If

            reportGroups(pageIndex).Visible = False
            documentPages(pageIndex).Visible = False
        Next

        VelratoWorkspaceRibbonPageSelectionPolicy.EnsureValidSelection(ribbonSalesCommands)
        VelratoWorkspaceRibbonReducePolicy.Apply(ribbonSalesCommands)
    End Sub

    ''' <summary>
    ''' Copies the icon of the first item that has an SVG or raster image onto the page. An SVG is
    ''' sized 18 by 18; a raster image first clears the SVG. With no such item, the page keeps its
    ''' current image.
    ''' </summary>
    Private Shared Sub ApplyGeneratedPageIcon(page As RibbonPage, items As IEnumerable(Of BarButtonItem))
        If page Is Nothing OrElse items Is Nothing Then
            Return
        End If

        Dim sourceItem = items.FirstOrDefault(Function(item) item IsNot Nothing AndAlso (item.ImageOptions.SvgImage IsNot Nothing OrElse item.ImageOptions.Image IsNot Nothing))
        If sourceItem Is Nothing Then
            Return
        End If

        If sourceItem.ImageOptions.SvgImage IsNot Nothing Then
            page.ImageOptions.SvgImage = sourceItem.ImageOptions.SvgImage
            page.ImageOptions.SvgImageSize = New Size(18, 18)
        Else
            page.ImageOptions.SvgImage = Nothing
            page.ImageOptions.Image = sourceItem.ImageOptions.Image
        End If
    End Sub

    ''' <summary>
    ''' Fully tears down every generated sheet button: it unhooks the handler, unlinks the button
    ''' from each document group, removes it from the ribbon items and disposes it. The list is
    ''' cleared only after the loop, because a For Each cannot change the list it walks.
    ''' </summary>
    Private Sub ClearGeneratedSheetButtons()
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonSalesCommands)
        For Each button In _generatedSheetButtons
            RemoveHandler button.ItemClick, AddressOf SheetButton_ItemClick
            For Each groupItem In GetDocumentGroups()
                SilaWorkspaceDynamicRibbonManager.RemoveItemLink(groupItem, button)
            Next

            ribbonSalesCommands.Items.Remove(button)
            button.Dispose()
        Next

        _generatedSheetButtons.Clear()
    End Sub

    ''' <summary>
    ''' Same teardown as for sheet buttons, but it unhooks the module command handler that fallback
    ''' buttons were given.
    ''' </summary>
    Private Sub ClearGeneratedFallbackButtons()
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonSalesCommands)
        For Each button In _generatedDocumentFallbackButtons
            RemoveHandler button.ItemClick, AddressOf AdditionalCommand_ItemClick
            For Each groupItem In GetDocumentGroups()
                SilaWorkspaceDynamicRibbonManager.RemoveItemLink(groupItem, button)
            Next

            ribbonSalesCommands.Items.Remove(button)
            button.Dispose()
        Next

        _generatedDocumentFallbackButtons.Clear()
    End Sub

    ''' <summary>
    ''' Besides the buttons, this also removes and disposes every generated group on pageSalesMore
    ''' and hides both the page and its static group. BuildAdditionalCommands relies on this to
    ''' start from an empty page.
    ''' </summary>
    Private Sub ClearGeneratedModuleButtons()
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonSalesCommands)
        For Each button In _generatedModuleButtons
            RemoveHandler button.ItemClick, AddressOf AdditionalCommand_ItemClick
            For Each groupItem In _generatedModuleGroups
                SilaWorkspaceDynamicRibbonManager.RemoveItemLink(groupItem, button)
            Next

            ribbonSalesCommands.Items.Remove(button)
            button.Dispose()
        Next

        _generatedModuleButtons.Clear()
        For Each groupItem In _generatedModuleGroups
            pageSalesMore.Groups.Remove(groupItem)
            groupItem.Dispose()
        Next

        _generatedModuleGroups.Clear()
        groupSalesMore.Visible = False
        pageSalesMore.Visible = False
    End Sub

    ''' <summary>
    ''' TryCast yields Nothing when the tag is not a SalesSheetCommand, and that value is passed on
    ''' unchanged.
    ''' </summary>
    Private Sub SheetButton_ItemClick(sender As Object, e As ItemClickEventArgs)
        ExecuteSheetCommand(TryCast(e.Item.Tag, SalesSheetCommand))
    End Sub

End Class
