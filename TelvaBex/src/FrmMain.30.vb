' Builds the list of shortcut candidates a workspace module can offer, in three passes that append
' to one list: document-book shortcuts (one per allowed sheet of each requested document type),
' report shortcuts (one per allowed ribbon item, fanned out per document type for two named
' commands), and the module's remaining report or ribbon-command routes. Every pass checks the
' same authorization object and marks a candidate pinned when its route key matches a non-group
' entry in _workspaceResolvedShortcuts. The session cache key is captured before the awaits, so
' results from a session that changed mid-load are dropped. A final pass filters and deduplicates
' the list.
Imports DevExpress.DXperience.Demos
Imports DevExpress.Utils.Design
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraScheduler
Imports Microsoft.VisualBasic.Logging
Imports Newtonsoft.Json

Partial Public Class FrmMain
    Inherits RibbonForm

    ''' <summary>
    ''' Returns a List, empty rather than Nothing, when the module is missing, not allowed, or the
    ''' session changes during loading; callers never get a null sequence.
    ''' </summary>
    Private Async Function BuildWorkspaceShortcutCandidatesAsync(moduleDefinition As VelratoWorkspaceModuleDefinition,
                                                                 documentTypes As IEnumerable(Of Integer)) As Task(Of IEnumerable(Of VelratoWorkspaceShortcutCandidate))
        Dim candidates As New List(Of VelratoWorkspaceShortcutCandidate)
        If moduleDefinition Is Nothing Then Return candidates

        ' Captured before any Await and compared after each one; on a mismatch the method returns
        ' at once, and since no candidate has been added yet, that result is empty.
        Dim sessionCacheKey = VelratoSessionContext.Current.CacheKey
        ' The module's cached Authorization is used when present; RefreshWorkspaceAuthorization is
        ' called only when it is Nothing.
        Dim authorization = If(moduleDefinition.Authorization, RefreshWorkspaceAuthorization(moduleDefinition))
        If authorization Is Nothing OrElse Not authorization.ModuleAllowed Then Return candidates

        ' Pinned lookups ignore case, so a stored key "Report:ABC" matches a route key
        ' "report:abc"; group shortcuts never count as pins.
        Dim pinnedShortcutKeys = New HashSet(Of String)(
            _workspaceResolvedShortcuts.
                Where(Function(shortcut) shortcut IsNot Nothing AndAlso Not shortcut.IsGroupShortcut).
                Select(Function(shortcut) shortcut.Key),
            StringComparer.OrdinalIgnoreCase)

        ' A Nothing argument becomes an empty set, and zero, negative and repeated ids are
        ' dropped, so {3, 3, 0, -1, 7} becomes {3, 7}; with no ids left, the whole book pass and
        ' the per-type fan-out are skipped.
        Dim documentTypeIds = If(documentTypes, Enumerable.Empty(Of Integer)()).
            Where(Function(value) value > 0).
            Distinct().
            ToArray()
        Dim documentTypeNames = New Dictionary(Of Integer, String)()

        If documentTypeIds.Length > 0 Then
            Dim names = Await VelratoWorkspaceReferenceCache.LoadDocumentTypeNamesAsync(
                documentTypeIds,
                Nothing)
            If sessionCacheKey <> VelratoSessionContext.Current.CacheKey Then
                Return candidates
            End If

            ' Rows with a non-positive id or a blank trimmed name are skipped; a later row for the
            ' same id overwrites an earlier one.
            For Each row As DataRow In names.Rows
                Dim documentTypeId As Integer =
                    CInt(OBJ.ToDec(row("DocumentType"), Nothing))
                Dim documentTypeName = Convert.ToString(row("DocumentTypeName")).Trim()
                If documentTypeId > 0 AndAlso documentTypeName.Length > 0 Then
                    documentTypeNames(documentTypeId) = documentTypeName
                End If
            Next

            Dim sheets = Await VelratoWorkspaceReferenceCache.LoadAllowedSheetsAsync(
                documentTypeIds,
                Nothing)
            If sessionCacheKey <> VelratoSessionContext.Current.CacheKey Then
                Return candidates
            End If

            If authorization Is Nothing OrElse Not authorization.ModuleAllowed Then
                Return candidates
            End If

            ' A sheet becomes a book candidate only if both ids are positive, the sheet is
            ' allowed, and the module has an allowed book command for that document type.
            For Each row As DataRow In sheets.Rows
                Dim documentTypeId As Integer = CInt(OBJ.ToDec(row("DocumentType"), Nothing))
                Dim sheetId As Integer = CInt(OBJ.ToDec(row("SheetID"), Nothing))
                If documentTypeId <= 0 OrElse sheetId <= 0 OrElse
                   Not authorization.IsSheetAllowed(sheetId) Then
                    Continue For
                End If

                Dim documentCommand = FindWorkspaceDocumentCommand(moduleDefinition, documentTypeId)
                Dim commandName As String = WorkspaceCommandName(documentCommand)
                ' IsCommandAllowed with False gates whether the candidate exists at all; the call
                ' with True is used below only for Enabled, so a candidate can appear yet be
                ' disabled.
                If documentCommand Is Nothing OrElse
                   String.IsNullOrWhiteSpace(commandName) OrElse
                   Not SilaWorkspaceDocumentCommandResolver.IsBookCommand(commandName) OrElse
                   Not authorization.IsCommandAllowed(commandName, False) Then
                    Continue For
                End If

                Dim route As New SilaWorkspaceRouteDescriptor() With {
                    .TargetKind = SilaWorkspaceShortcutTargetKind.DocumentBook,
                    .ModuleKey = moduleDefinition.Key,
                    .SourceCommandName = commandName,
                    .DocumentType = documentTypeId,
                    .SheetID = sheetId
                }

                ' The label prefers a DocumentTypeName column on the sheet row itself, then the
                ' name loaded earlier, then empty; an empty label falls back to the module caption
                ' for Description and to the fixed prefix plus the id for ParentCaption.
                Dim documentTypeLabel = If(row.Table.Columns.Contains("DocumentTypeName"),
                                       Convert.ToString(row("DocumentTypeName")).Trim(),
                                       String.Empty)
                If documentTypeLabel.Length = 0 Then
                    documentTypeNames.TryGetValue(documentTypeId, documentTypeLabel)
                    If documentTypeLabel Is Nothing Then documentTypeLabel = String.Empty
                End If

                ' DisplayOrder packs type and sheet, e.g. type 3 sheet 12 gives 300012, so books
                ' sort by type then sheet while sheet ids stay below 100000.
                candidates.Add(New VelratoWorkspaceShortcutCandidate() With {
                    .Route = route,
                    .Caption = Convert.ToString(row("SheetName")).Trim(),
                    .Description = If(documentTypeLabel.Length > 0,
                                          documentTypeLabel,
                                          moduleDefinition.Caption),
                    .SvgImage = documentCommand.SvgImage,
                    .RasterImage = documentCommand.RasterImage,
                    .Allowed = True,
                    .Enabled = documentCommand.Enabled AndAlso authorization.IsCommandAllowed(commandName, True),
                    .IsPinned = pinnedShortcutKeys.Contains(route.TargetKey),
                    .Category = VelratoWorkspaceShortcutCandidateCategory.Books,
                    .ParentKey = documentTypeId.ToString(Globalization.CultureInfo.InvariantCulture),
                    .ParentCaption = If(documentTypeLabel.Length > 0,
                                            documentTypeLabel,
                                            "نوع المستند " & documentTypeId.ToString(Globalization.CultureInfo.InvariantCulture)),
                    .DisplayOrder = documentTypeId * 100000 + sheetId
                })
            Next
        End If

        Dim dashboardPermissionProfile = SilaWorkspaceDashboardPermissionProfile.FromModule(moduleDefinition)
        ' Only these two commands are expanded into one report shortcut per requested document
        ' type; all other ribbon items get a single shortcut with document type 0.
        Dim allowedSourceCommandNames = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"BarFatoraHaraka", "BarEsalHaraka"}
        ' Starts from the dashboard profile's command names and is then widened with every allowed
        ' command from a report group or with a Report route; the third pass later uses this set
        ' to skip commands already emitted here.
        Dim allowedRibbonItemNames = New HashSet(Of String)(dashboardPermissionProfile.PermissionCommandNames,
                                                            StringComparer.OrdinalIgnoreCase)

        If moduleDefinition.Groups IsNot Nothing Then
            For Each group In moduleDefinition.Groups.Where(Function(value) value IsNot Nothing AndAlso value.Commands IsNot Nothing)
                Dim allowReportCommands = IsWorkspaceShortcutReportGroup(group.Caption)
                For Each command As VelratoWorkspaceCommandDefinition In group.Commands.Where(Function(value) value IsNot Nothing)
                    Dim sourceCommandName = WorkspaceCommandName(command)
                    If String.IsNullOrWhiteSpace(sourceCommandName) OrElse
                       Not authorization.IsCommandAllowed(sourceCommandName, False) Then
                        Continue For
                    End If

                    If allowReportCommands OrElse
                       (command.Route IsNot Nothing AndAlso
                        command.Route.TargetKind = SilaWorkspaceShortcutTargetKind.Report) Then
                        allowedRibbonItemNames.Add(sourceCommandName)
                    End If
                Next
            Next
        End If

        Dim ribbonItemOrder As Integer = 0
        ' ribbonItemOrder advances only for items that produce candidates, because a skipped item
        ' jumps past the increment.
        For Each ribbonItemName In allowedRibbonItemNames
            Dim ribbonItem = FindWorkspaceRibbonItem(ribbonItemName)
            If ribbonItem Is Nothing OrElse
               Not authorization.IsCommandAllowed(ribbonItemName, False) Then
                Continue For
            End If

            Dim hasCommandLevelPermission = authorization.IsCommandAllowed(ribbonItemName, False)
            ' When the module catalog has a matching command, its images and Enabled flag take
            ' precedence over the ribbon item's own.
            Dim catalogCommand = FindWorkspaceCommand(moduleDefinition, ribbonItemName)
            ' Example: BarFatoraHaraka at ribbonItemOrder 2 with ids {5, 7} yields two candidates
            ' with DisplayOrder 2005 and 2007, captioned "<item caption> - <type name>" when a
            ' name for that type was loaded.
            Dim documentTypeFilters = If(allowedSourceCommandNames.Contains(ribbonItemName) AndAlso
                                         documentTypeIds.Length > 0,
                                         documentTypeIds,
                                         New Integer() {0})
            For Each documentTypeFilter In documentTypeFilters
                Dim route As New SilaWorkspaceRouteDescriptor() With {
                    .TargetKind = SilaWorkspaceShortcutTargetKind.Report,
                    .ModuleKey = moduleDefinition.Key,
                    .SourceCommandName = ribbonItemName,
                    .DocumentType = documentTypeFilter
                }
                Dim documentTypeLabel As String = Nothing
                If documentTypeFilter > 0 Then
                    ' Left as Nothing for filter 0 or an id with no loaded name, which keeps the
                    ' plain ribbon caption and the module caption as Description.
                    documentTypeNames.TryGetValue(documentTypeFilter, documentTypeLabel)
                End If
                Dim caption As String = ribbonItem.Caption
                If Not String.IsNullOrWhiteSpace(documentTypeLabel) Then
                    caption &= " - " & documentTypeLabel.Trim()
                End If

                candidates.Add(New VelratoWorkspaceShortcutCandidate() With {
                    .Route = route,
                    .Caption = caption,
                    .Description = If(String.IsNullOrWhiteSpace(documentTypeLabel),
                                      moduleDefinition.Caption,
                                      documentTypeLabel.Trim()),
                    .SvgImage = If(catalogCommand Is Nothing, ribbonItem.ImageOptions.SvgImage, catalogCommand.SvgImage),
                    .RasterImage = If(catalogCommand Is Nothing,
                                          WorkspaceCatalogRasterImage(ribbonItem),
                                          catalogCommand.RasterImage),
                    .Allowed = hasCommandLevelPermission,
                    .Enabled = hasCommandLevelPermission AndAlso
                               authorization.IsCommandAllowed(ribbonItemName, True) AndAlso
                               If(catalogCommand Is Nothing,
                                  GetWorkspaceRibbonItemEnabledForUse(ribbonItem),
                                  catalogCommand.Enabled),
                    .IsPinned = pinnedShortcutKeys.Contains(route.TargetKey),
                    .Category = VelratoWorkspaceShortcutCandidateCategory.Reports,
                    .DisplayOrder = ribbonItemOrder * 1000 + documentTypeFilter
                })
            Next

            ribbonItemOrder += 1
        Next

        If moduleDefinition.Groups IsNot Nothing Then
            ' Groups are visited by DisplayOrder and commands by ItemOrder, matching the
            ' DisplayOrder formula used below.
            For Each group In moduleDefinition.Groups.Where(Function(value) value IsNot Nothing AndAlso value.Commands IsNot Nothing).OrderBy(Function(value) value.DisplayOrder)
                For Each command As VelratoWorkspaceCommandDefinition In group.Commands.Where(Function(value) value IsNot Nothing).OrderBy(Function(value) value.ItemOrder)
                    Dim commandName = WorkspaceCommandName(command)
                    ' Commands without a source item, not allowed, or already emitted by the
                    ' ribbon pass are skipped, so the same command is not offered twice from two
                    ' passes.
                    If command.SourceItem Is Nothing OrElse
                       String.IsNullOrWhiteSpace(commandName) OrElse
                       Not authorization.IsCommandAllowed(commandName, False) OrElse
                       allowedRibbonItemNames.Contains(commandName) Then
                        Continue For
                    End If

                    SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(
                        commandName,
                        command.DocumentInfo,
                        command.BaseDocumentType)
                    ' Book commands are skipped here because books were already produced per sheet
                    ' in the first pass.
                    If SilaWorkspaceDocumentCommandResolver.IsBookCommand(commandName) Then Continue For

                    ' Works on the value from Copy rather than command.Route, then keeps only
                    ' routes that pass IsValid and target either Report or RibbonCommand.
                    Dim route = If(command.Route Is Nothing, Nothing, command.Route.Copy())
                    If route Is Nothing OrElse Not route.IsValid OrElse
                       Not (route.TargetKind = SilaWorkspaceShortcutTargetKind.Report OrElse
                            route.TargetKind = SilaWorkspaceShortcutTargetKind.RibbonCommand) Then
                        Continue For
                    End If

                    ' A ribbon command placed in a report group is promoted to a Report route and
                    ' categorised as a report; otherwise it stays in OtherRoutes.
                    Dim isReportShortcut = route.TargetKind = SilaWorkspaceShortcutTargetKind.Report OrElse
                                           IsWorkspaceShortcutReportGroup(group.Caption)
                    If isReportShortcut Then route.TargetKind = SilaWorkspaceShortcutTargetKind.Report
                    candidates.Add(New VelratoWorkspaceShortcutCandidate() With {
                        .Route = route,
                        .Caption = command.Caption,
                        .Description = If(String.IsNullOrWhiteSpace(group.Caption),
                                          moduleDefinition.Caption,
                                          group.Caption),
                        .SvgImage = command.SvgImage,
                        .RasterImage = command.RasterImage,
                        .Allowed = True,
                        .Enabled = command.Enabled AndAlso
                                   authorization.IsCommandAllowed(commandName, True),
                        .IsPinned = pinnedShortcutKeys.Contains(route.TargetKey),
                        .Category = If(isReportShortcut,
                                       VelratoWorkspaceShortcutCandidateCategory.Reports,
                                       VelratoWorkspaceShortcutCandidateCategory.OtherRoutes),
                        .DisplayOrder = group.DisplayOrder * 1000 + command.ItemOrder
                    })
                Next
            Next
        End If

        ' Drops candidates lacking a route, not allowed, or with a blank caption, then keeps the
        ' first candidate per Key, ignoring case; because GroupBy preserves first-seen order,
        ' books win over ribbon reports, which win over other routes, and the order in which they
        ' were added is kept.
        Return candidates.
            Where(Function(candidate) candidate IsNot Nothing AndAlso
                                      candidate.Route IsNot Nothing AndAlso
                                      candidate.Allowed AndAlso
                                      Not String.IsNullOrWhiteSpace(candidate.Caption)).
            GroupBy(Function(candidate) candidate.Key, StringComparer.OrdinalIgnoreCase).
            Select(Function(group) group.First()).
            ToList()
    End Function

End Class
