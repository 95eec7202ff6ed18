' Tracks versioned loads of a dynamically built ribbon and lets a change reach the ribbon only
' while its load version is still current. A load is current only if the session key and
' permission identity match those captured when it began, and ribbon changes must run on the
' thread that created the manager. A caller gets a version from BeginLoad, applies ribbon changes
' through CommitProjection or CommitUpdate, then reports CompleteLoad or FailLoad; any of these
' steps returns False once a newer load or Dispose has superseded the version. Shared helpers
' find, move and remove item links, and the visibility policy hides groups and pages that have no
' allowed, visible command. Route descriptors build the normalized target keys that shortcut
' definitions use as their keys.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Public NotInheritable Class SilaWorkspaceDynamicRibbonManager
    Implements IDisposable

    ''' <summary>
    ''' Raised by BeginLoad and Dispose; every increment makes all earlier versions fail IsCurrent.
    ''' </summary>
    Private _requestVersion As Integer
    ''' <summary>
    ''' Captured by BeginLoad; IsCurrent rechecks the session and permission values, while the scope
    ''' is only compared in CommitProjection.
    ''' </summary>
    Private _loadSessionKey As String
    Private _loadScopeIdentity As String
    Private _loadPermissionIdentity As String
    ''' <summary>
    ''' Captured when the instance is constructed; both commit methods refuse to run on any other
    ''' thread.
    ''' </summary>
    Private ReadOnly _ownerThreadId As Integer = Threading.Thread.CurrentThread.ManagedThreadId
    Private _disposed As Boolean
    Private _committedDocumentProjection As VelratoWorkspaceDocumentRibbonProjectionSnapshot
    ''' <summary>
    ''' Once set, CommitProjection refuses projections for a different module (case-insensitive)
    ''' until Dispose clears it.
    ''' </summary>
    Private _committedModuleKey As String
    Private _snapshot As New SilaWorkspaceDynamicRibbonSnapshot With {.State = SilaWorkspaceDynamicRibbonLoadState.NotStarted}

    Public ReadOnly Property Snapshot As SilaWorkspaceDynamicRibbonSnapshot
        Get
            ' Returns a new copy so callers cannot alter the stored snapshot through the returned
            ' object.
            Return New SilaWorkspaceDynamicRibbonSnapshot With {
                .State = _snapshot.State,
                .RequestVersion = _snapshot.RequestVersion,
                .ErrorMessage = _snapshot.ErrorMessage
            }
        End Get
    End Property

    ''' <summary>
    ''' After Dispose the version is not incremented, and the returned value already fails IsCurrent
    ''' because _disposed is set.
    ''' </summary>
    Public Function BeginLoad(Optional documentScopeIdentity As String = Nothing) As Integer
        If _disposed Then Return _requestVersion
        ' Example: with _requestVersion at 3 this returns 4, and a later CompleteLoad(3) returns
        ' False.
        Dim version = Threading.Interlocked.Increment(_requestVersion)
        _loadSessionKey = VelratoSessionContext.Current.CacheKey
        _loadScopeIdentity = documentScopeIdentity
        _loadPermissionIdentity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        ' A new snapshot replaces the old one, so a previous ErrorMessage does not survive a new
        ' load.
        _snapshot = New SilaWorkspaceDynamicRibbonSnapshot With {
            .State = SilaWorkspaceDynamicRibbonLoadState.Loading,
            .RequestVersion = version
        }
        Return version
    End Function

    Public Function CompleteLoad(version As Integer) As Boolean
        ' A stale caller leaves the snapshot as the newer load set it.
        If Not IsCurrent(version) Then Return False
        _snapshot = New SilaWorkspaceDynamicRibbonSnapshot With {
            .State = SilaWorkspaceDynamicRibbonLoadState.Ready,
            .RequestVersion = version
        }
        Return True
    End Function

    Public Function FailLoad(version As Integer, errorMessage As String) As Boolean
        If Not IsCurrent(version) Then Return False
        _snapshot = New SilaWorkspaceDynamicRibbonSnapshot With {
            .State = SilaWorkspaceDynamicRibbonLoadState.Failed,
            .RequestVersion = version,
            .ErrorMessage = If(errorMessage, String.Empty)
        }
        Return True
    End Function

    ''' <summary>
    ''' The version must match, and both identities must still equal those captured by BeginLoad, so
    ''' a session or permission change makes the current version stale without any new BeginLoad.
    ''' </summary>
    Public Function IsCurrent(version As Integer) As Boolean
        Return Not _disposed AndAlso version = Threading.Volatile.Read(_requestVersion) AndAlso
            String.Equals(_loadSessionKey, VelratoSessionContext.Current.CacheKey, StringComparison.Ordinal) AndAlso
            String.Equals(_loadPermissionIdentity, VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Rejects the commit unless the version is current, the projection is complete and carries
    ''' this version, the scope matches the one given to BeginLoad, the module key is non-blank and
    ''' matches any module already committed, and the call is on the owner thread.
    ''' </summary>
    Public Function CommitProjection(version As Integer, projection As VelratoWorkspaceDocumentRibbonProjectionSnapshot, commitAction As Action) As Boolean
        If Not IsCurrent(version) OrElse projection Is Nothing OrElse Not projection.IsComplete OrElse projection.RequestVersion <> version OrElse commitAction Is Nothing OrElse
            Threading.Thread.CurrentThread.ManagedThreadId <> _ownerThreadId OrElse
            Not String.Equals(projection.ScopeIdentity, _loadScopeIdentity, StringComparison.Ordinal) OrElse String.IsNullOrWhiteSpace(projection.ModuleKey) OrElse
            (_committedModuleKey IsNot Nothing AndAlso Not String.Equals(_committedModuleKey, projection.ModuleKey, StringComparison.OrdinalIgnoreCase)) Then Return False
        commitAction.Invoke()
        ' Checked again after the action in case a newer load, Dispose or identity change happened
        ' while it ran; the ribbon edits stay, but the projection is not recorded.
        If Not IsCurrent(version) Then Return False
        _committedDocumentProjection = projection
        _committedModuleKey = projection.ModuleKey
        Return True
    End Function

    Public Function CommitUpdate(version As Integer, ribbon As RibbonControl, commitAction As Action) As Boolean
        ' Disposed or disposing ribbons are refused so the action never touches a torn-down
        ' control.
        If Not IsCurrent(version) OrElse ribbon Is Nothing OrElse ribbon.IsDisposed OrElse ribbon.Disposing OrElse commitAction Is Nothing OrElse
            Threading.Thread.CurrentThread.ManagedThreadId <> _ownerThreadId Then Return False
        ' Batches the action's item and layout changes; the Finally block resumes layout and ends
        ' the update even if the action throws.
        ribbon.Manager.BeginUpdate()
        ribbon.SuspendLayout()
        Try
            commitAction.Invoke()
            ' The return value reports whether the version survived the action; the changes are
            ' applied either way.
            Return IsCurrent(version)
        Finally
            ribbon.ResumeLayout(False)
            ribbon.Manager.EndUpdate()
        End Try
    End Function

    Public ReadOnly Property CommittedDocumentProjection As VelratoWorkspaceDocumentRibbonProjectionSnapshot
        Get
            Return _committedDocumentProjection
        End Get
    End Property

    ''' <summary>
    ''' Matches by reference, not name, and returns the first link found.
    ''' </summary>
    Public Shared Function FindItemLink(group As RibbonPageGroup, item As BarItem) As BarItemLink
        If group Is Nothing OrElse item Is Nothing Then Return Nothing
        For index = 0 To group.ItemLinks.Count - 1
            Dim link = group.ItemLinks(index)
            If link IsNot Nothing AndAlso ReferenceEquals(link.Item, item) Then Return link
        Next index
        Return Nothing
    End Function

    Public Shared Sub RemoveItemLink(group As RibbonPageGroup, item As BarItem)
        Dim link = FindItemLink(group, item)
        ' Removes only the first matching link in the group.
        If link IsNot Nothing Then group.ItemLinks.Remove(link)
    End Sub

    Public Shared Function FindGeneratedItemByKey(items As IList(Of BarButtonItem), key As String) As BarButtonItem
        If items Is Nothing OrElse String.IsNullOrWhiteSpace(key) Then Return Nothing
        For index = 0 To items.Count - 1
            Dim item = items(index)
            ' Name comparison ignores case, so "Save" and "SAVE" count as the same key.
            If item IsNot Nothing AndAlso String.Equals(CType(item, BarItem).Name, key, StringComparison.OrdinalIgnoreCase) Then Return item
        Next index
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes one link for the item from each other group, then adds a link to the target only if
    ''' none exists there, so repeated calls do not duplicate it.
    ''' </summary>
    Public Shared Sub MoveItemLink(groups As IEnumerable(Of RibbonPageGroup), targetGroup As RibbonPageGroup, item As BarItem)
        If groups Is Nothing OrElse targetGroup Is Nothing OrElse item Is Nothing Then Return
        For Each group In groups
            If group Is Nothing OrElse ReferenceEquals(group, targetGroup) Then Continue For
            RemoveItemLink(group, item)
        Next group
        If FindItemLink(targetGroup, item) Is Nothing Then targetGroup.ItemLinks.Add(item)
    End Sub

    ''' <summary>
    ''' Removes every item whose Name is not in activeKeys, or every item when activeKeys is
    ''' Nothing; null entries are also dropped from the list.
    ''' </summary>
    Public Shared Sub RemoveStaleItems(ribbon As RibbonControl, items As IList(Of BarButtonItem), activeKeys As ISet(Of String), groups As IEnumerable(Of RibbonPageGroup), detachHandler As Action(Of BarButtonItem))
        If items Is Nothing Then Return
        ' Walks backwards so RemoveAt does not shift the entries still to be visited.
        For index = items.Count - 1 To 0 Step -1
            Dim item = items(index)
            ' Membership follows the comparer of the set the caller passes.
            If item IsNot Nothing AndAlso activeKeys IsNot Nothing AndAlso activeKeys.Contains(CType(item, BarItem).Name) Then Continue For
            If item IsNot Nothing Then
                ' Each teardown step ignores ObjectDisposedException, so an item that is already
                ' partly disposed still goes through the remaining steps and leaves the list.
                Try
                    If detachHandler IsNot Nothing Then detachHandler.Invoke(item)
                Catch ex As ObjectDisposedException
                End Try
                If groups IsNot Nothing Then
                    For Each group In groups
                        Try
                            RemoveItemLink(group, CType(item, BarItem))
                        Catch ex As ObjectDisposedException
                        End Try
                    Next group
                End If
                Try
                    If ribbon IsNot Nothing Then ribbon.Items.Remove(CType(item, BarItem))
                Catch ex As ObjectDisposedException
                End Try
                Try
                    CType(item, IDisposable).Dispose()
                Catch ex As ObjectDisposedException
                End Try
            End If
            items.RemoveAt(index)
        Next index
    End Sub

    Public Shared Function HasVisibleCommands(page As RibbonPage) As Boolean
        ' Shortcut groups do not count, so a page with only shortcut commands reports False.
        Return SilaWorkspaceRibbonVisibilityPolicy.HasEffectiveBusinessCommand(page)
    End Function

    Public Shared Function AnyGroup(page As RibbonPage, predicate As Func(Of RibbonPageGroup, Boolean)) As Boolean
        If page Is Nothing Then Return False
        For index = 0 To page.Groups.Count - 1
            Dim group = page.Groups(index)
            ' A null predicate makes every group fail the test, so the result is False.
            If group IsNot Nothing AndAlso predicate IsNot Nothing AndAlso predicate(group) Then Return True
        Next index
        Return False
    End Function

    Public Shared Function FindGroupByName(page As RibbonPage, groupName As String) As RibbonPageGroup
        If page Is Nothing OrElse String.IsNullOrWhiteSpace(groupName) Then Return Nothing
        For index = 0 To page.Groups.Count - 1
            Dim group = page.Groups(index)
            If group IsNot Nothing AndAlso String.Equals(group.Name, groupName, StringComparison.OrdinalIgnoreCase) Then Return group
        Next index
        Return Nothing
    End Function

    Public Shared Function ContainsGroup(page As RibbonPage, target As RibbonPageGroup) As Boolean
        If page Is Nothing OrElse target Is Nothing Then Return False
        For index = 0 To page.Groups.Count - 1
            If ReferenceEquals(page.Groups(index), target) Then Return True
        Next index
        Return False
    End Function

    ''' <summary>
    ''' Returns a snapshot array without null entries, so callers can change page.Groups while
    ''' iterating it.
    ''' </summary>
    Public Shared Function GetGroups(page As RibbonPage) As RibbonPageGroup()
        If page Is Nothing Then Return Array.Empty(Of RibbonPageGroup)()
        Dim groups As New List(Of RibbonPageGroup)(page.Groups.Count)
        For index = 0 To page.Groups.Count - 1
            Dim group = page.Groups(index)
            If group IsNot Nothing Then groups.Add(group)
        Next index
        Return groups.ToArray()
    End Function

    Public Shared Function CountVisiblePages(ribbon As RibbonControl) As Integer
        If ribbon Is Nothing Then Return 0
        Dim total As Integer
        For index = 0 To ribbon.Pages.Count - 1
            Dim page = ribbon.Pages(index)
            If page IsNot Nothing AndAlso page.Visible Then total += 1
        Next index
        Return total
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True
        ' Moves the version forward so every in-flight version fails IsCurrent, even though
        ' _disposed alone would already reject it.
        Threading.Interlocked.Increment(_requestVersion)
        ' The snapshot is reset to NotStarted under the new version, and the committed projection
        ' and module lock are dropped.
        _snapshot = New SilaWorkspaceDynamicRibbonSnapshot With {
            .State = SilaWorkspaceDynamicRibbonLoadState.NotStarted,
            .RequestVersion = _requestVersion
        }
        _committedDocumentProjection = Nothing
        _committedModuleKey = Nothing
    End Sub

End Class

Public NotInheritable Class SilaWorkspaceDocumentSourceProjectionPolicy
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Example: permission allowed, source not executable and 2 allowed sheets gives True, while
    ''' CanUseStandaloneFallback gives False for the same input.
    ''' </summary>
    Public Shared Function CanProjectDocumentSource(permissionAllowed As Boolean, sourceExecutable As Boolean, allowedSheetCount As Integer) As Boolean
        Return permissionAllowed AndAlso (sourceExecutable OrElse allowedSheetCount > 0)
    End Function

    Public Shared Function CanUseStandaloneFallback(permissionAllowed As Boolean, sourceExecutable As Boolean) As Boolean
        Return permissionAllowed AndAlso sourceExecutable
    End Function

End Class

Public NotInheritable Class SilaWorkspaceRibbonVisibilityPolicy

    ''' <summary>
    ''' Groups whose Name starts with this prefix, in any case, are treated as shortcut groups
    ''' rather than business groups.
    ''' </summary>
    Private Const ShortcutGroupPrefix As String = "groupWorkspaceShortcuts_"

    Private Sub New()
    End Sub

    Public Shared Function HasEffectiveVisibleCommand(group As RibbonPageGroup) As Boolean
        If group Is Nothing Then Return False
        For index = 0 To group.ItemLinks.Count - 1
            Dim link = group.ItemLinks(index)
            If link IsNot Nothing AndAlso IsEffectiveVisibleItem(link.Item) Then Return True
        Next index
        Return False
    End Function

    Public Shared Function HasEffectiveBusinessCommand(page As RibbonPage) As Boolean
        If page Is Nothing Then Return False
        For index = 0 To page.Groups.Count - 1
            Dim group = page.Groups(index)
            If group IsNot Nothing AndAlso Not IsShortcutGroup(group) AndAlso HasEffectiveVisibleCommand(group) Then Return True
        Next index
        Return False
    End Function

    ''' <summary>
    ''' Uses two passes: business groups are shown or hidden first, which decides whether the page
    ''' has a business command, and then each shortcut group is shown only if the page has one and
    ''' the group itself has a visible command.
    ''' </summary>
    Public Shared Function ReconcilePage(page As RibbonPage) As Boolean
        If page Is Nothing Then Return False
        Dim hasBusinessVisibleCommand As Boolean
        For index = 0 To page.Groups.Count - 1
            Dim group = page.Groups(index)
            If group Is Nothing OrElse IsShortcutGroup(group) Then Continue For
            Dim visible = HasEffectiveVisibleCommand(group)
            group.Visible = visible
            hasBusinessVisibleCommand = hasBusinessVisibleCommand OrElse visible
        Next index
        For index = 0 To page.Groups.Count - 1
            Dim group = page.Groups(index)
            If group IsNot Nothing AndAlso IsShortcutGroup(group) Then
                group.Visible = hasBusinessVisibleCommand AndAlso HasEffectiveVisibleCommand(group)
            End If
        Next index
        ' Example: a page whose only visible item sits in a shortcut group ends with that group
        ' and the page both hidden.
        page.Visible = hasBusinessVisibleCommand
        Return hasBusinessVisibleCommand
    End Function

    Public Shared Sub ReconcileRibbon(ribbon As RibbonControl, Optional preserveSelection As Boolean = True)
        If ribbon Is Nothing OrElse ribbon.IsDisposed OrElse ribbon.Disposing Then Return
        ' The selection is read before reconciling because hiding pages can change which page is
        ' selected.
        Dim selectedPage = If(preserveSelection, ribbon.SelectedPage, Nothing)
        ribbon.SuspendLayout()
        Try
            For index = 0 To ribbon.Pages.Count - 1
                ReconcilePage(ribbon.Pages(index))
            Next index
            ' Restores the earlier page only if it stayed visible; otherwise the selection policy
            ' picks a valid page.
            If selectedPage IsNot Nothing AndAlso selectedPage.Visible Then
                ribbon.SelectedPage = selectedPage
            Else
                VelratoWorkspaceRibbonPageSelectionPolicy.EnsureValidSelection(ribbon)
            End If
            ' Runs after visibility is settled, so it traces the structure as it is finally shown.
            AuditVisibleStructure(ribbon)
        Finally
            ' ResumeLayout(True) forces a layout pass so the new visibility takes effect at once.
            ribbon.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Only writes trace entries: one for each visible group without an effective command, and one
    ''' for each visible page without a business command. It changes nothing.
    ''' </summary>
    Private Shared Sub AuditVisibleStructure(ribbon As RibbonControl)
        For pageIndex = 0 To ribbon.Pages.Count - 1
            Dim page = ribbon.Pages(pageIndex)
            If page Is Nothing OrElse Not page.Visible Then Continue For
            For groupIndex = 0 To page.Groups.Count - 1
                Dim group = page.Groups(groupIndex)
                If group IsNot Nothing AndAlso group.Visible AndAlso Not HasEffectiveVisibleCommand(group) Then
                    ' A ribbon with a null Name is traced as "Workspace".
                    SilaWorkspacePerformanceTrace.Write("ribbon.visible_empty_group", If(CType(ribbon, Control).Name, "Workspace"), "page=" & If(page.Name, String.Empty) & ";group=" & If(group.Name, String.Empty))
                End If
            Next groupIndex
            If Not HasEffectiveBusinessCommand(page) Then SilaWorkspacePerformanceTrace.Write("ribbon.visible_empty_page", If(CType(ribbon, Control).Name, "Workspace"), "page=" & If(page.Name, String.Empty))
        Next pageIndex
    End Sub

    Public Shared Function IsShortcutGroup(group As RibbonPageGroup) As Boolean
        ' A null Name is treated as empty, so such a group is never a shortcut group.
        Return group IsNot Nothing AndAlso (If(group.Name, String.Empty)).StartsWith(ShortcutGroupPrefix, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' An item whose Tag is a command or shortcut definition marked not Allowed is never effective;
    ''' otherwise any Visibility except Never counts. A disposed item counts as not visible.
    ''' </summary>
    Private Shared Function IsEffectiveVisibleItem(item As BarItem) As Boolean
        If item Is Nothing Then Return False
        Try
            Dim commandDefinition As VelratoWorkspaceCommandDefinition = TryCast(item.Tag, VelratoWorkspaceCommandDefinition)
            If commandDefinition IsNot Nothing AndAlso Not commandDefinition.Allowed Then Return False
            Dim shortcutDefinition As SilaWorkspaceShortcutDefinition = TryCast(item.Tag, SilaWorkspaceShortcutDefinition)
            If shortcutDefinition IsNot Nothing AndAlso Not shortcutDefinition.Allowed Then Return False
            Return item.Visibility <> BarItemVisibility.Never
        Catch ex As ObjectDisposedException
            Return False
        End Try
    End Function
End Class

Public NotInheritable Class SilaWorkspaceRouteDescriptor
    Public Property TargetKind As SilaWorkspaceShortcutTargetKind
    Public Property ModuleKey As String = String.Empty
    Public Property SourceCommandName As String = String.Empty
    Public Property DocumentType As Integer
    Public Property SheetID As Integer

    ''' <summary>
    ''' Module and command parts are trimmed and lower-cased. Example: module " Sales " with
    ''' DocumentType 5 and SheetID 2 as a DocumentBook gives "book:sales:5:2"; a Report with
    ''' DocumentType 0 and command "Print" gives "report:sales:print".
    ''' </summary>
    Public ReadOnly Property TargetKey As String
        Get
            Dim moduleName = NormalizePart(ModuleKey)
            Dim sourceName = NormalizePart(SourceCommandName)
            Select Case TargetKind
                Case SilaWorkspaceShortcutTargetKind.ModuleApplication
                    Return "module:" & moduleName
                Case SilaWorkspaceShortcutTargetKind.DocumentBook
                    Return String.Format(Globalization.CultureInfo.InvariantCulture, "book:{0}:{1}:{2}", moduleName, DocumentType, SheetID)
                Case SilaWorkspaceShortcutTargetKind.Report
                    If DocumentType > 0 Then
                        Return String.Format(Globalization.CultureInfo.InvariantCulture, "report:{0}:{1}:{2}", moduleName, sourceName, DocumentType)
                    End If
                    Return "report:" & moduleName & ":" & sourceName
                Case Else
                    ' RibbonCommand and any other kind share the "command:" form.
                    Return "command:" & moduleName & ":" & sourceName
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Requires a non-blank ModuleKey; then a DocumentBook needs positive DocumentType and SheetID,
    ''' and commands and reports need a non-blank source command name. Any other kind is invalid.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            If String.IsNullOrWhiteSpace(ModuleKey) Then Return False

            Select Case TargetKind
                Case SilaWorkspaceShortcutTargetKind.ModuleApplication
                    Return True
                Case SilaWorkspaceShortcutTargetKind.DocumentBook
                    Return DocumentType > 0 AndAlso SheetID > 0
                Case SilaWorkspaceShortcutTargetKind.RibbonCommand, SilaWorkspaceShortcutTargetKind.Report
                    Return Not String.IsNullOrWhiteSpace(SourceCommandName)
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Every member is a value or a string, so the copy can be changed without affecting the
    ''' original.
    ''' </summary>
    Public Function Copy() As SilaWorkspaceRouteDescriptor
        Return New SilaWorkspaceRouteDescriptor() With {
            .TargetKind = TargetKind,
            .ModuleKey = ModuleKey,
            .SourceCommandName = SourceCommandName,
            .DocumentType = DocumentType,
            .SheetID = SheetID
        }
    End Function

    Private Shared Function NormalizePart(value As String) As String
        Return (If(value, String.Empty)).Trim().ToLowerInvariant()
    End Function
End Class

Public NotInheritable Class SilaWorkspaceShortcutDefinition
    Private _tileImage As System.Drawing.Image

    Public Property WorkspaceShortcutID As Long
    Public Property IsGroupShortcut As Boolean
    Public Property UserNo As Long
    Public Property DisplayOrder As Integer
    Public Property Route As SilaWorkspaceRouteDescriptor
    Public ReadOnly Property Key As String
        Get
            ' Without a Route the key is empty, so such shortcuts all share the same key.
            Return If(Route IsNot Nothing, Route.TargetKey, String.Empty)
        End Get
    End Property
    Public Property Caption As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property SvgImage As SvgImage
    Public Property RasterImage As System.Drawing.Image
    Public Property Allowed As Boolean
    Public Property Enabled As Boolean

    ''' <summary>
    ''' While SvgImage is set, every read renders it again at 44x44 and replaces the cached image;
    ''' the raster image is used only when nothing is cached yet.
    ''' </summary>
    Public ReadOnly Property TileImage As System.Drawing.Image
        Get
            If SvgImage IsNot Nothing Then _tileImage = VelratoWorkspaceThemeHelper.RenderSvgIcon(SvgImage, New System.Drawing.Size(44, 44))
            If _tileImage Is Nothing AndAlso RasterImage IsNot Nothing Then _tileImage = RasterImage
            Return _tileImage
        End Get
    End Property
End Class
