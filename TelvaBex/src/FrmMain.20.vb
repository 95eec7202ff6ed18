' Builds the workspace shell on top of the classic ribbon form: it snapshots the ribbon's page,
' group and item visibility and enabled state, keyed by Name, then restores it when leaving
' workspace mode. ApplyMainShellMode drives the switch between the two shells. The permission
' checks answer from the snapshot while one is held and from the live ribbon otherwise, and they
' also explain denials to the user. The module builders turn ribbon groups or loose items into
' workspace module and command definitions. Each built module is appended to the caller's list and
' stored in WorkspaceModules under its key.
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Sub CaptureWorkspaceRibbonState()
        ' The flag makes repeated captures no-ops, so the first snapshot survives later calls
        ' until a restore. Capturing again after the workspace has changed the ribbon would
        ' overwrite the classic values.
        If WorkspaceRibbonStateCaptured Then Return
        WorkspaceRibbonPageVisibleState.Clear()
        WorkspaceRibbonGroupVisibleState.Clear()
        WorkspaceRibbonItemEnabledState.Clear()
        WorkspaceRibbonItemVisibilityState.Clear()
        ' State is keyed by Name, so two pages, groups or items with the same name share one
        ' entry, and the last one visited wins.
        For Each page In GetMainRibbonPages()
            If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Name) Then Continue For
            WorkspaceRibbonPageVisibleState(page.Name) = page.Visible
            For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
                If group Is Nothing OrElse String.IsNullOrWhiteSpace(group.Name) Then Continue For
                WorkspaceRibbonGroupVisibleState(group.Name) = group.Visible
                For Each itemLink As DevExpress.XtraBars.BarItemLink In group.ItemLinks
                    Dim item = itemLink.Item
                    If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Continue For
                    WorkspaceRibbonItemEnabledState(item.Name) = item.Enabled
                    WorkspaceRibbonItemVisibilityState(item.Name) = item.Visibility
                Next
            Next
        Next
        ' A second pass over every item in the bar manager picks up items that no group links to.
        ' Items already seen through group links are stored again with the same values.
        For Each rawItem As DevExpress.XtraBars.BarItem In RibbonControl1.Manager.Items
            Dim item As DevExpress.XtraBars.BarItem = rawItem
            If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Continue For
            WorkspaceRibbonItemEnabledState(item.Name) = item.Enabled
            WorkspaceRibbonItemVisibilityState(item.Name) = item.Visibility
        Next
        WorkspaceRibbonStateCaptured = True
    End Sub
    Private Sub RestoreWorkspaceRibbonState()
        ' Without a snapshot there is nothing to restore, so live ribbon state is left as it is.
        If Not WorkspaceRibbonStateCaptured Then Return
        For Each page In GetMainRibbonPages()
            If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Name) Then Continue For
            If WorkspaceRibbonPageVisibleState.ContainsKey(page.Name) Then page.Visible = WorkspaceRibbonPageVisibleState(page.Name)
            For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
                If group Is Nothing OrElse String.IsNullOrWhiteSpace(group.Name) Then Continue For
                If WorkspaceRibbonGroupVisibleState.ContainsKey(group.Name) Then group.Visible = WorkspaceRibbonGroupVisibleState(group.Name)
            Next
        Next
        ' Item state is restored through the manager's item list only, which covers items reached
        ' through group links as well. Items whose names were never captured keep their current
        ' state.
        For Each rawItem As DevExpress.XtraBars.BarItem In RibbonControl1.Manager.Items
            Dim item As DevExpress.XtraBars.BarItem = rawItem
            If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Continue For
            If WorkspaceRibbonItemEnabledState.ContainsKey(item.Name) Then item.Enabled = WorkspaceRibbonItemEnabledState(item.Name)
            If WorkspaceRibbonItemVisibilityState.ContainsKey(item.Name) Then item.Visibility = WorkspaceRibbonItemVisibilityState(item.Name)
        Next
        ' Clearing the snapshot and the flag makes the Captured getters and the ForUse helpers
        ' fall back to live values. It also lets the next CaptureWorkspaceRibbonState take a fresh
        ' snapshot.
        WorkspaceRibbonPageVisibleState.Clear()
        WorkspaceRibbonGroupVisibleState.Clear()
        WorkspaceRibbonItemEnabledState.Clear()
        WorkspaceRibbonItemVisibilityState.Clear()
        WorkspaceRibbonStateCaptured = False
    End Sub
    Private Function IsWorkspaceShortcutRibbonItem(item As DevExpress.XtraBars.BarItem) As Boolean
        If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Return False
        Return WorkspaceShortcutRibbonItems.Contains(item.Name)
    End Function
    ''' <summary>
    ''' Returns the captured visibility when the item's name is in the snapshot, otherwise its live
    ''' visibility. A Nothing item counts as Always here, unlike
    ''' GetWorkspaceRibbonItemVisibilityForUse, which returns Never.
    ''' </summary>
    Private Function GetWorkspaceCapturedItemVisibility(item As DevExpress.XtraBars.BarItem) As DevExpress.XtraBars.BarItemVisibility
        If item Is Nothing Then Return DevExpress.XtraBars.BarItemVisibility.Always
        If WorkspaceRibbonItemVisibilityState.ContainsKey(item.Name) Then
            Return WorkspaceRibbonItemVisibilityState(item.Name)
        End If
        Return item.Visibility
    End Function
    ''' <summary>
    ''' Same lookup as the visibility getter: captured value first, then the live Enabled value.
    ''' Nothing yields True.
    ''' </summary>
    Private Function GetWorkspaceCapturedItemEnabled(item As DevExpress.XtraBars.BarItem) As Boolean
        If item Is Nothing Then Return True
        If WorkspaceRibbonItemEnabledState.ContainsKey(item.Name) Then
            Return WorkspaceRibbonItemEnabledState(item.Name)
        End If
        Return item.Enabled
    End Function
    Private Function GetWorkspaceCapturedPageVisible(page As DevExpress.XtraBars.Ribbon.RibbonPage) As Boolean
        If page Is Nothing Then Return True
        If WorkspaceRibbonPageVisibleState.ContainsKey(page.Name) Then
            Return WorkspaceRibbonPageVisibleState(page.Name)
        End If
        Return page.Visible
    End Function
    Private Function GetWorkspaceCapturedGroupVisible(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As Boolean
        If group Is Nothing Then Return True
        If WorkspaceRibbonGroupVisibleState.ContainsKey(group.Name) Then
            Return WorkspaceRibbonGroupVisibleState(group.Name)
        End If
        Return group.Visible
    End Function
    ''' <summary>
    ''' Entering workspace mode takes the snapshot and leaving it restores the snapshot. With no
    ''' ribbon control, both directions do nothing.
    ''' </summary>
    Private Sub ApplyWorkspaceRibbonChrome(workspaceMode As Boolean)
        If RibbonControl1 Is Nothing Then
            Return
        End If

        If workspaceMode Then
            CaptureWorkspaceRibbonState()
        Else
            RestoreWorkspaceRibbonState()
        End If
    End Sub
    Public Sub ApplyMainShellMode()
        If pnlNewShell Is Nothing Then Return
        ' Workspace mode is forced off unless the system type name equals VelratoName, ignoring case,
        ' whatever UseSilaWorkspace was set to.
        If Not String.Equals(CStr(SystemTypeName), CStr(VelratoName), StringComparison.OrdinalIgnoreCase) Then
            UseSilaWorkspace = False
        End If
        ' Classic path: the active workspace module is closed and the ribbon restored first. The
        ' classic shell state is then restored only if the workspace shell had actually been
        ' applied. Branding, availability gates and navigation are reapplied last, so they work on
        ' the restored ribbon.
        If Not UseSilaWorkspace Then
            CloseWorkspaceActiveModule()
            pnlNewShell.Visible = False
            ApplyWorkspaceRibbonChrome(False)
            If WorkspaceMainShellApplied Then
                RestoreClassicMainShellState()
            End If
            WorkspaceMainShellApplied = False
            ApplyClassicBrandingVisibility()
            ApplyRibbonAvailabilityGates()
            ApplyMainNavigationEntries()
            Return
        End If
        ' Classic branding and shell state are captured only on the first switch into the
        ' workspace. Re-applying the workspace shell does not overwrite the saved classic layout
        ' with the already hidden panels.
        If Not WorkspaceMainShellApplied Then
            ApplyOriginalClassicBrandingState()
            CaptureClassicMainShellState()
        End If
        ApplyWorkspaceRibbonChrome(True)
        ApplyWorkspaceMainTitleBar()
        ' Keeps the status bar as it was in the classic shell when that state was captured;
        ' otherwise it is shown.
        RibbonStatusBar1.Visible = If(ClassicMainShellStateCaptured, ClassicRibbonStatusBarVisible, True)
        SidePanelLeft.Visible = False
        SidePanel2.Visible = False
        SidePanel1.Visible = False
        LblSysCompanyName.Visible = False
        PictureEditLogo.Visible = False
        SidePanelFill.Visible = False
        ApplyNewModuleSecurity()
        pnlNewShell.Visible = False
        ' The subtitle uses the company caption, or falls back to the form's own Text when the
        ' caption is blank.
        workspaceHome.WorkspaceSubtitle = If(String.IsNullOrWhiteSpace(BarSysCompanyName.Caption), Text, BarSysCompanyName.Caption)
        WorkspaceMainShellApplied = True
        EnsureWorkspaceShellLayout()
        PerformLayout()
    End Sub
    ''' <summary>
    ''' A button is usable only when enabled and not Never-visible, with both values taken from the
    ''' snapshot while one exists. It must also pass the license check for its name. An exception
    ''' from that check is swallowed and the button stays usable.
    ''' </summary>
    Private Function CanUseRibbonButton(item As DevExpress.XtraBars.BarButtonItem) As Boolean
        If item Is Nothing Then Return False
        Dim itemEnabled = GetWorkspaceRibbonItemEnabledForUse(item)
        Dim itemVisibility = GetWorkspaceRibbonItemVisibilityForUse(item)
        If Not itemEnabled OrElse itemVisibility = DevExpress.XtraBars.BarItemVisibility.Never Then Return False
        Try
            If Not String.IsNullOrWhiteSpace(item.Name) AndAlso Not PermissionLicenseAllowed(item.Name, False) Then Return False
        Catch
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Stops at the first usable button. An empty or all-Nothing list gives False.
    ''' </summary>
    Private Function CanUseAnyRibbonButton(ParamArray items() As DevExpress.XtraBars.BarButtonItem) As Boolean
        For Each item In items
            If CanUseRibbonButton(item) Then Return True
        Next
        Return False
    End Function
    Private Function GetWorkspaceRibbonItemVisibilityForUse(item As DevExpress.XtraBars.BarItem) As DevExpress.XtraBars.BarItemVisibility
        If item Is Nothing Then Return DevExpress.XtraBars.BarItemVisibility.Never
        If WorkspaceRibbonStateCaptured Then
            Return GetWorkspaceCapturedItemVisibility(item)
        End If
        Return item.Visibility
    End Function
    Private Function GetWorkspaceRibbonButtonVisibilityForUse(item As DevExpress.XtraBars.BarButtonItem) As DevExpress.XtraBars.BarItemVisibility
        Return GetWorkspaceRibbonItemVisibilityForUse(item)
    End Function
    Private Function GetWorkspaceRibbonItemEnabledForUse(item As DevExpress.XtraBars.BarItem) As Boolean
        If item Is Nothing Then Return False
        If WorkspaceRibbonStateCaptured Then
            Return GetWorkspaceCapturedItemEnabled(item)
        End If
        Return item.Enabled
    End Function
    ''' <summary>
    ''' BarReportStudio is decided only by ReportStudioCommandAvailable and skips the enabled,
    ''' visibility and license checks. BarCRM is decided by SilaCrmDesktop.Available once it passes
    ''' enabled and visibility, so it skips the license check. Every other item follows the same
    ''' rules as CanUseRibbonButton.
    ''' </summary>
    Private Function CanUseWorkspaceRibbonItem(item As DevExpress.XtraBars.BarItem) As Boolean
        If item Is Nothing Then Return False
        If String.Equals(item.Name, "BarReportStudio", StringComparison.OrdinalIgnoreCase) Then Return ReportStudioCommandAvailable()
        Dim itemEnabled = If(WorkspaceRibbonStateCaptured, GetWorkspaceCapturedItemEnabled(item), item.Enabled)
        Dim itemVisibility = GetWorkspaceRibbonItemVisibilityForUse(item)
        If Not itemEnabled OrElse itemVisibility = DevExpress.XtraBars.BarItemVisibility.Never Then
            Return False
        End If
        If item.Name = "BarCRM" Then Return SilaCrmDesktop.Available()
        Try
            If Not String.IsNullOrWhiteSpace(item.Name) AndAlso Not PermissionLicenseAllowed(item.Name, False) Then Return False
        Catch
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Finds the first failing check and returns its message. The order is ribbon permission
    ''' availability, then the security column of every page and group that links the item, then the
    ''' item's own security column, then the license. When none of them fails, or a check throws,
    ''' the generic message at the end is returned.
    ''' </summary>
    Friend Function DescribeWorkspaceRibbonDenial(item As DevExpress.XtraBars.BarItem) As String
        If item Is Nothing Then Return String.Empty
        If String.Equals(item.Name, "BarReportStudio", StringComparison.OrdinalIgnoreCase) Then
            Return ReportStudioCommandDenial()
        End If
        ' Ampersands are stripped from the caption so that shortcut markers do not show in the
        ' message. A blank caption falls back to the item name.
        Dim label = If(String.IsNullOrWhiteSpace(item.Caption), item.Name, item.Caption.Replace("&", ""))
        Try
            If Not RibbonPermissionAvailable(item.Name) Then
                Return "«" & label & "» غير متاح في هذا النشاط أو الترخيص."
            End If
            For Each page In GetMainRibbonPages()
                If page Is Nothing Then Continue For
                For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
                    If group Is Nothing Then Continue For
                    If group.ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink)().Any(Function(link) link IsNot Nothing AndAlso link.Item Is item) Then
                        If Not SecurityColumnAllowed(page.Name, True) Then Return "لا تملك صلاحية صفحة «" & page.Text & "» التي يتبعها «" & label & "»؛ اطلبها من مدير النظام."
                        If Not SecurityColumnAllowed(group.Name, True) Then Return "لا تملك صلاحية مجموعة «" & group.Text & "» التي يتبعها «" & label & "»؛ اطلبها من مدير النظام."
                    End If
                Next
            Next
            If Not SecurityColumnAllowed(item.Name, True) Then Return "لا تملك صلاحية «" & label & "»؛ اطلبها من مدير النظام."
            If Not PermissionLicenseAllowed(item.Name, False) Then Return "«" & label & "» غير مشمول بالترخيص الحالي."
        Catch
        End Try
        Return "لا يمكن فتح «" & label & "» بالصلاحيات الحالية؛ راجع مدير النظام."
    End Function
    Private Sub ShowWorkspaceRibbonDenial(item As DevExpress.XtraBars.BarItem)
        Dim message = DescribeWorkspaceRibbonDenial(item)
        ' A Nothing item produces an empty message, so no box is shown.
        If message <> String.Empty Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, message, "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Private Function CanUseWorkspaceRibbonButton(item As DevExpress.XtraBars.BarButtonItem) As Boolean
        Return CanUseWorkspaceRibbonItem(item)
    End Function
    ''' <summary>
    ''' Stricter than CanUseWorkspaceRibbonItem. The item needs a baseline, a non-blank trimmed
    ''' name, the security column, module-access permission and the license. Here an exception from
    ''' the license check denies access.
    ''' </summary>
    Private Function CanProjectWorkspaceDocumentSource(item As DevExpress.XtraBars.BarButtonItem) As Boolean
        If item Is Nothing OrElse Not GetItemBaseline(item) Then Return False
        Dim permissionKey = (If(item.Name, String.Empty)).Trim()
        If permissionKey.Length = 0 Then Return False
        If Not SecurityColumnAllowed(permissionKey, True) Then Return False
        If Not VelratoModuleAccessService.PermissionAvailable(permissionKey) Then Return False
        Try
            If Not PermissionLicenseAllowed(permissionKey, False) Then Return False
        Catch
            Return False
        End Try
        Return True
    End Function
    Private Function CanUseAnyWorkspaceRibbonButton(ParamArray items() As DevExpress.XtraBars.BarButtonItem) As Boolean
        For Each item In items
            If CanUseWorkspaceRibbonButton(item) Then Return True
        Next
        Return False
    End Function
    Private Function GetRibbonGroupText(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup, fallbackText As String) As String
        If group IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(group.Text) Then Return group.Text
        Return fallbackText
    End Function
    Private Function GetRibbonPageText(page As DevExpress.XtraBars.Ribbon.RibbonPage, fallbackText As String) As String
        If page IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(page.Text) Then Return page.Text
        Return fallbackText
    End Function
    ''' <summary>
    ''' Out-of-range indexes give Nothing instead of throwing. For example, index 3 on a page with 3
    ''' groups returns Nothing.
    ''' </summary>
    Private Function GetRibbonPageGroup(page As DevExpress.XtraBars.Ribbon.RibbonPage, index As Integer) As DevExpress.XtraBars.Ribbon.RibbonPageGroup
        If page Is Nothing OrElse index < 0 OrElse index >= page.Groups.Count Then Return Nothing
        Return page.Groups(index)
    End Function
    ''' <summary>
    ''' A group is available when its captured visibility is True and the page that holds it is
    ''' visible in the snapshot. A group found on no main ribbon page counts as available once its
    ''' own visibility passes.
    ''' </summary>
    Private Function IsWorkspaceRibbonGroupAvailable(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As Boolean
        If group Is Nothing OrElse Not GetWorkspaceCapturedGroupVisible(group) Then Return False
        For Each page In GetMainRibbonPages()
            For Each pageGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
                If pageGroup Is group Then Return GetWorkspaceCapturedPageVisible(page)
            Next
        Next
        Return True
    End Function
    ''' <summary>
    ''' Returns Nothing when the group is unavailable or yields no commands, and AddWorkspaceModule
    ''' then leaves it out. Static items and items with blank trimmed captions are skipped. Each
    ''' command's description is the group caption.
    ''' </summary>
    Private Function BuildWorkspaceCommandGroup(group As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As VelratoWorkspaceCommandGroupDefinition
        If Not IsWorkspaceRibbonGroupAvailable(group) Then Return Nothing
        Dim commandGroup As New VelratoWorkspaceCommandGroupDefinition With {
            .Key = group.Name,
            .Caption = group.Text
        }
        For Each itemLink As DevExpress.XtraBars.BarItemLink In group.ItemLinks
            Dim item = itemLink.Item
            If item Is Nothing OrElse Not CanUseWorkspaceRibbonItem(item) OrElse TypeOf item Is DevExpress.XtraBars.BarStaticItem Then Continue For
            Dim commandCaption = (If(item.Caption, String.Empty)).Trim()
            If commandCaption.Length = 0 Then Continue For
            commandGroup.Commands.Add(New VelratoWorkspaceCommandDefinition With {
                .Key = item.Name,
                .Caption = commandCaption,
                .Description = group.Text,
                .SvgImage = item.ImageOptions.SvgImage,
                .SourceItem = item,
                .Enabled = True
            })
        Next
        Return If(commandGroup.Commands.Count = 0, Nothing, commandGroup)
    End Function
    ''' <summary>
    ''' The module is dropped, not added empty, when none of its source groups produces a command.
    ''' </summary>
    Private Sub AddWorkspaceModule(modules As List(Of VelratoWorkspaceModuleDefinition), moduleKey As String, caption As String, sourceItem As DevExpress.XtraBars.BarItem, ParamArray sourceGroups() As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Dim moduleDefinition As New VelratoWorkspaceModuleDefinition With {
            .Key = moduleKey,
            .Category = String.Empty,
            .Caption = caption,
            .Description = String.Empty,
            .SvgImage = If(sourceItem Is Nothing, Nothing, sourceItem.ImageOptions.SvgImage)
        }
        For Each sourceGroup In sourceGroups
            Dim commandGroup = BuildWorkspaceCommandGroup(sourceGroup)
            If commandGroup IsNot Nothing Then moduleDefinition.Groups.Add(commandGroup)
        Next
        If Not moduleDefinition.HasCommands Then
            Return
        End If
        ' With no image on the source item, the module takes the first SVG image found among its
        ' commands, in group order.
        If moduleDefinition.SvgImage Is Nothing Then
            For Each groupDefinition In moduleDefinition.Groups
                For Each commandDefinition In groupDefinition.Commands
                    If commandDefinition.SvgImage IsNot Nothing Then
                        moduleDefinition.SvgImage = commandDefinition.SvgImage
                        Exit For
                    End If
                Next
                If moduleDefinition.SvgImage IsNot Nothing Then Exit For
            Next
        End If
        ' The list gets a new entry on every call, while WorkspaceModules replaces any earlier
        ' module with the same key.
        modules.Add(moduleDefinition)
        WorkspaceModules(moduleKey) = moduleDefinition
    End Sub
    ''' <summary>
    ''' Collects loose items into a single group keyed moduleKey &amp; "Commands", so "Tools" gives
    ''' "ToolsCommands". Unlike BuildWorkspaceCommandGroup, static items are not excluded and no
    ''' group visibility is checked.
    ''' </summary>
    Private Sub AddWorkspaceUtilityModule(modules As List(Of VelratoWorkspaceModuleDefinition), moduleKey As String, moduleCaption As String, groupCaption As String, ParamArray sourceItems() As DevExpress.XtraBars.BarItem)
        Dim moduleDefinition As New VelratoWorkspaceModuleDefinition With {
            .Key = moduleKey,
            .Category = String.Empty,
            .Caption = moduleCaption,
            .Description = String.Empty
        }
        Dim groupDefinition As New VelratoWorkspaceCommandGroupDefinition With {
            .Key = moduleKey & "Commands",
            .Caption = groupCaption
        }
        For Each item In sourceItems
            If item Is Nothing OrElse Not CanUseWorkspaceRibbonItem(item) Then Continue For
            Dim commandCaption = (If(item.Caption, String.Empty)).Trim()
            If commandCaption.Length = 0 Then Continue For
            groupDefinition.Commands.Add(New VelratoWorkspaceCommandDefinition With {
                .Key = item.Name,
                .Caption = commandCaption,
                .Description = groupCaption,
                .SvgImage = item.ImageOptions.SvgImage,
                .SourceItem = item,
                .Enabled = True
            })
            ' The module image is the first SVG image among the accepted items, in argument order.
            If moduleDefinition.SvgImage Is Nothing AndAlso item.ImageOptions.SvgImage IsNot Nothing Then moduleDefinition.SvgImage = item.ImageOptions.SvgImage
        Next
        ' When no item passes, the module is not added to the list or the dictionary.
        If groupDefinition.Commands.Count = 0 Then
            Return
        End If
        moduleDefinition.Groups.Add(groupDefinition)
        modules.Add(moduleDefinition)
        WorkspaceModules(moduleKey) = moduleDefinition
    End Sub
End Class
