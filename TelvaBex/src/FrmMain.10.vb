' Narrows the main ribbon to the commands of the active workspace module and puts it back
' afterwards; it also themes the tabbed MDI surface, manages content transitions and opens sales
' document forms. RefreshWorkspaceLiteRibbonProjection snapshots page, group and item visibility
' into three dictionaries, works out the module from the active MDI child, and passes its
' definition to ApplyWorkspaceLiteRibbonProjection. Apply and Restore both read only those
' dictionaries, so a capture must come before either. A reentrancy flag guards both writers, and
' an applied flag tells ResetWorkspaceLiteRibbonProjection whether a restore is due.
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking2010.Views.Widget
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraLayout.Filtering.Templates
Imports DevExpress.XtraTab
Imports Newtonsoft.Json
Imports System.Linq
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports PrivaFen

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Replaces the snapshot with the current visibility of each main ribbon page, the groups on
    ''' those pages, and each bar item that any workspace module command points at.
    ''' </summary>
    Private Sub CaptureWorkspaceLiteRibbonProjection()
        If RibbonControl1 Is Nothing Then
            Exit Sub
        End If

        ' Clearing first drops pages and items that no longer appear, so Apply and Restore never
        ' touch objects the latest capture did not see.
        _workspaceLitePageVisibility.Clear()
        _workspaceLiteGroupVisibility.Clear()
        _workspaceLiteItemVisibility.Clear()

        For Each page As RibbonPage In GetMainRibbonPages()
            If page Is Nothing Then
                Continue For
            End If

            _workspaceLitePageVisibility(page) = page.Visible

            For Each group As RibbonPageGroup In page.Groups
                ' A group object reached again through a later page keeps the value recorded the
                ' first time.
                If group Is Nothing OrElse _workspaceLiteGroupVisibility.ContainsKey(group) Then
                    Continue For
                End If

                _workspaceLiteGroupVisibility(group) = group.Visible
            Next
        Next

        ' Only items referenced by module commands are recorded, so bar items outside every module
        ' are left as they are by Apply and Restore.
        For Each item In GetWorkspaceLiteManagedItems()
            _workspaceLiteItemVisibility(item) = item.Visibility
        Next
    End Sub
    ''' <summary>
    ''' Writes the snapshot back in the order items, groups, pages. With discardSnapshot the
    ''' snapshot is cleared even if a write throws, and later Restore calls then exit early because
    ''' the page count is zero.
    ''' </summary>
    Private Sub RestoreWorkspaceLiteRibbonProjection(Optional discardSnapshot As Boolean = False)
        ' An empty page snapshot means nothing was captured. The flag blocks re-entry while
        ' visibility is being written, for example from events that those changes raise.
        If RibbonControl1 Is Nothing OrElse _workspaceLitePageVisibility.Count = 0 OrElse _workspaceLiteApplyingProjection Then
            Exit Sub
        End If

        _workspaceLiteApplyingProjection = True
        SuspendLayout()
        ' BeginUpdate and EndUpdate batch the visibility changes so the bar manager updates once
        ' rather than per item.
        RibbonControl1.Manager.BeginUpdate()
        Try
            For Each entry In _workspaceLiteItemVisibility
                If entry.Key IsNot Nothing Then
                    entry.Key.Visibility = entry.Value
                End If
            Next

            For Each entry In _workspaceLiteGroupVisibility
                If entry.Key IsNot Nothing Then
                    entry.Key.Visible = entry.Value
                End If
            Next

            For Each entry In _workspaceLitePageVisibility
                If entry.Key IsNot Nothing Then
                    entry.Key.Visible = entry.Value
                End If
            Next
            ' Cleared so ResetWorkspaceLiteRibbonProjection does not restore again until Apply
            ' succeeds once more.
            _workspaceLiteProjectionApplied = False
        Finally
            If discardSnapshot Then
                _workspaceLitePageVisibility.Clear()
                _workspaceLiteGroupVisibility.Clear()
                _workspaceLiteItemVisibility.Clear()
            End If
            RibbonControl1.Manager.EndUpdate()
            ResumeLayout(False)
            _workspaceLiteApplyingProjection = False
        End Try
    End Sub
    Private Sub RefreshWorkspaceLiteRibbonProjection()
        If Not UseSilaWorkspace OrElse RibbonControl1 Is Nothing Then
            Exit Sub
        End If

        CaptureWorkspaceLiteRibbonProjection()

        ' When no live child is active, or its key is blank, the previously remembered key stays
        ' in use. So closing every tab re-projects the last module instead of clearing it.
        Dim activeChild As Form = ActiveMdiChild
        If activeChild IsNot Nothing AndAlso Not activeChild.IsDisposed Then
            Dim moduleKey As String = ResolveWorkspaceLiteModuleKey(activeChild)
            If Not String.IsNullOrWhiteSpace(moduleKey) Then
                _workspaceLiteActiveModuleKey = moduleKey
            End If
        End If

        Dim moduleDefinition As VelratoWorkspaceModuleDefinition = Nothing
        ' A module is projected only when its key is found in WorkspaceModules and HasCommands is
        ' true; any other case falls through to clearing the key.
        If Not String.IsNullOrWhiteSpace(_workspaceLiteActiveModuleKey) AndAlso
           WorkspaceModules.TryGetValue(_workspaceLiteActiveModuleKey, moduleDefinition) AndAlso
           moduleDefinition IsNot Nothing AndAlso
           moduleDefinition.HasCommands Then
            ApplyWorkspaceLiteRibbonProjection(moduleDefinition)
            Exit Sub
        End If

        _workspaceLiteActiveModuleKey = String.Empty
        HideWorkspaceLiteRibbon()
    End Sub
    Private Sub ResetWorkspaceLiteRibbonProjection()
        If Not UseSilaWorkspace Then
            Exit Sub
        End If

        ' Restores without discarding the snapshot, so a later Apply can still read the recorded
        ' page visibility.
        If _workspaceLiteProjectionApplied Then
            RestoreWorkspaceLiteRibbonProjection()
        End If
        _workspaceLiteActiveModuleKey = String.Empty
        HideWorkspaceLiteRibbon()
    End Sub
    ''' <summary>
    ''' Keeps RibbonControl1 as the form's ribbon and the control visible, but sets the ribbon to
    ''' Hidden. Apply, Refresh and Reset all end here, so the projection only decides selection and
    ''' item visibility behind a hidden ribbon.
    ''' </summary>
    Private Sub HideWorkspaceLiteRibbon()
        If RibbonControl1 Is Nothing Then
            Exit Sub
        End If

        Ribbon = RibbonControl1
        RibbonControl1.Visible = True
        RibbonVisibility = RibbonVisibility.Hidden
    End Sub
    ''' <summary>
    ''' A command counts when it is allowed and has a source item. A group counts when at least one
    ''' of its commands counts. A page counts when it is the module's source page or owns a counted
    ''' group, and only if it was visible when captured.
    ''' </summary>
    Private Sub ApplyWorkspaceLiteRibbonProjection(moduleDefinition As VelratoWorkspaceModuleDefinition)
        If moduleDefinition Is Nothing OrElse RibbonControl1 Is Nothing OrElse _workspaceLiteApplyingProjection Then
            Exit Sub
        End If

        Dim visiblePages As New HashSet(Of RibbonPage)
        Dim visibleGroups As New HashSet(Of RibbonPageGroup)
        Dim visibleItems As New HashSet(Of BarItem)

        ' WorkspaceLitePageWasVisible keeps a page that was hidden at capture out of the set, so
        ' the projection can never reveal it.
        If moduleDefinition.SourcePage IsNot Nothing AndAlso WorkspaceLitePageWasVisible(moduleDefinition.SourcePage) Then
            visiblePages.Add(moduleDefinition.SourcePage)
        End If

        For Each group In moduleDefinition.Groups
            If group Is Nothing OrElse group.Commands Is Nothing Then
                Continue For
            End If

            Dim hasVisibleCommands As Boolean = False
            For Each commandDefinition In group.Commands
                If commandDefinition Is Nothing OrElse Not commandDefinition.Allowed OrElse commandDefinition.SourceItem Is Nothing Then
                    Continue For
                End If

                hasVisibleCommands = True
                visibleItems.Add(commandDefinition.SourceItem)
            Next

            If hasVisibleCommands AndAlso group.SourceGroup IsNot Nothing Then
                visibleGroups.Add(group.SourceGroup)
                Dim ownerPage As RibbonPage = WorkspaceCatalogOwnerPage(group.SourceGroup)
                If ownerPage IsNot Nothing AndAlso WorkspaceLitePageWasVisible(ownerPage) Then
                    visiblePages.Add(ownerPage)
                End If
            End If
        Next

        ' Example: a module whose commands are all disallowed leaves visibleItems empty, so the
        ' key is cleared and the ribbon hidden without changing any visibility.
        If visiblePages.Count = 0 OrElse visibleItems.Count = 0 Then
            _workspaceLiteActiveModuleKey = String.Empty
            HideWorkspaceLiteRibbon()
            Exit Sub
        End If

        _workspaceLiteApplyingProjection = True
        SuspendLayout()
        Try
            RibbonControl1.Manager.BeginUpdate()
            Try
                For Each entry In _workspaceLiteItemVisibility
                    If entry.Key IsNot Nothing Then
                        ' A kept item gets back its recorded visibility rather than a forced
                        ' Always, so an item recorded as Never stays Never. Every other recorded
                        ' item becomes Never.
                        entry.Key.Visibility = If(visibleItems.Contains(entry.Key), entry.Value, BarItemVisibility.Never)
                    End If
                Next

                For Each entry In _workspaceLiteGroupVisibility
                    If entry.Key IsNot Nothing Then
                        ' A group or page is shown only if it was visible at capture and is also
                        ' in the computed set.
                        entry.Key.Visible = entry.Value AndAlso visibleGroups.Contains(entry.Key)
                    End If
                Next

                For Each entry In _workspaceLitePageVisibility
                    If entry.Key IsNot Nothing Then
                        entry.Key.Visible = entry.Value AndAlso visiblePages.Contains(entry.Key)
                    End If
                Next
                _workspaceLiteProjectionApplied = True
            Finally
                RibbonControl1.Manager.EndUpdate()
            End Try

            ' The first page in GetMainRibbonPages order that survived the projection becomes
            ' selected. If none did, the selection is left unchanged.
            Dim selectedPage As RibbonPage = GetMainRibbonPages().FirstOrDefault(Function(page) page IsNot Nothing AndAlso visiblePages.Contains(page))
            If selectedPage IsNot Nothing Then
                RibbonControl1.SelectedPage = selectedPage
            End If

            HideWorkspaceLiteRibbon()
        Finally
            ' ResumeLayout(True) performs layout at once because pages changed visibility, whereas
            ' Restore resumes with False.
            ResumeLayout(True)
            _workspaceLiteApplyingProjection = False
        End Try
    End Sub
    ''' <summary>
    ''' Reads the latest snapshot only, so a page missing from it is treated as hidden.
    ''' </summary>
    Private Function WorkspaceLitePageWasVisible(page As RibbonPage) As Boolean
        If page Is Nothing Then
            Return False
        End If

        Dim wasVisible As Boolean
        Return _workspaceLitePageVisibility.TryGetValue(page, wasVisible) AndAlso wasVisible
    End Function
    ''' <summary>
    ''' Flattens every module's groups and commands into their distinct source items, skipping null
    ''' modules, groups, command lists, commands and items. ToArray evaluates the query once at call
    ''' time.
    ''' </summary>
    Private Function GetWorkspaceLiteManagedItems() As IEnumerable(Of BarItem)
        Return WorkspaceModules.Values _
            .Where(Function(definition) definition IsNot Nothing AndAlso definition.Groups IsNot Nothing) _
            .SelectMany(Function(definition) definition.Groups) _
            .Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing) _
            .SelectMany(Function(group) group.Commands) _
            .Where(Function(commandDefinition) commandDefinition IsNot Nothing AndAlso commandDefinition.SourceItem IsNot Nothing) _
            .Select(Function(commandDefinition) commandDefinition.SourceItem) _
            .Distinct() _
            .ToArray()
    End Function

    ''' <summary>
    ''' The flag keeps the handler on the shared default look-and-feel to a single subscription,
    ''' even when the window handle is created again.
    ''' </summary>
    Private Sub WorkspaceTabSurfaceCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        If Not _workspaceTabThemeAttached Then
            AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceTabThemeChanged
            _workspaceTabThemeAttached = True
        End If

        ApplyWorkspaceTabSurfaceTheme()
    End Sub

    Private Sub WorkspaceTabThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTabSurfaceTheme()
    End Sub

    ''' <summary>
    ''' Paints the tabbed MDI manager's background with the workspace control colour; it does
    ''' nothing outside workspace mode or while the form is being disposed.
    ''' </summary>
    Private Sub ApplyWorkspaceTabSurfaceTheme()
        If IsDisposed OrElse Disposing OrElse Not UseSilaWorkspace OrElse XtraTabbedMdiManager1 Is Nothing Then
            Exit Sub
        End If

        Dim workspaceSurfaceColor As Color = VelratoWorkspaceThemeHelper.ControlColor
        ' Returns early when the colour and UseBackColor are already in place, so repeated style
        ' events cause no further appearance changes.
        If XtraTabbedMdiManager1.Appearance.BackColor = workspaceSurfaceColor AndAlso
           XtraTabbedMdiManager1.Appearance.Options.UseBackColor Then
            Exit Sub
        End If

        XtraTabbedMdiManager1.Appearance.BackColor = workspaceSurfaceColor
        XtraTabbedMdiManager1.Appearance.Options.UseBackColor = True
    End Sub

    ''' <summary>
    ''' UserLookAndFeel.Default is static, so removing the handler stops it from keeping a reference
    ''' to this disposed form and calling into it.
    ''' </summary>
    Private Sub WorkspaceTabSurfaceDisposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If _workspaceTabThemeAttached Then
            RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceTabThemeChanged
            _workspaceTabThemeAttached = False
        End If
    End Sub
    ''' <summary>
    ''' Returns a disposable transition scope from the coordinator, falling back to the main shell
    ''' transition when no MDI surface exists. The coordinator is cached and rebuilt only when the
    ''' found MdiClient is a different instance.
    ''' </summary>
    Private Function BeginWorkspaceContentTransition() As IDisposable
        Dim workspaceSurface As MdiClient = FindWorkspaceMdiSurface(Me)
        If workspaceSurface Is Nothing Then
            Return BeginMainShellTransition()
        End If

        If _workspaceContentTransitionCoordinator Is Nothing OrElse
           _workspaceContentTransitionOwner IsNot workspaceSurface Then
            _workspaceContentTransitionOwner = workspaceSurface
            _workspaceContentTransitionCoordinator = New VelratoWorkspaceNavigationTransitionCoordinator(workspaceSurface, True)
        End If

        Return _workspaceContentTransitionCoordinator.BeginTransition()
    End Function

    ''' <summary>
    ''' Searches the control tree depth-first and returns the first MdiClient found, testing each
    ''' child before descending into it. A null or disposed container gives Nothing.
    ''' </summary>
    Private Shared Function FindWorkspaceMdiSurface(container As Control) As MdiClient
        If container Is Nothing OrElse container.IsDisposed Then
            Return Nothing
        End If

        For Each child As Control In container.Controls
            Dim mdiSurface = TryCast(child, MdiClient)
            If mdiSurface IsNot Nothing Then
                Return mdiSurface
            End If

            Dim nestedSurface = FindWorkspaceMdiSurface(child)
            If nestedSurface IsNot Nothing Then
                Return nestedSurface
            End If
        Next

        Return Nothing
    End Function

    Friend Sub OpenWorkspaceFatoraDocument(ownerForm As Form,
                                          documentType As Integer,
                                          documentCaption As String,
                                          selectedFatoraID As Long,
                                          selectedDocumentTypeSheet As Integer,
                                          allowMultiple As Boolean)
        ' A blank caption falls back to the title for the document type; otherwise the caption is
        ' trimmed.
        Dim resolvedCaption As String = If(String.IsNullOrWhiteSpace(documentCaption), GetFatoraTitleByDocumentType(documentType), documentCaption.Trim())
        ' Document types 17 and 18 always open with multiple instances allowed, whatever
        ' allowMultiple says.
        ShowFatoraFromMain(documentType, resolvedCaption, allowMultiple OrElse documentType = 17 OrElse documentType = 18, True, selectedFatoraID, selectedDocumentTypeSheet, ownerForm)
    End Sub

    ''' <summary>
    ''' Opens a search form for one sales document type in a main tab, returning silently when the
    ''' sales workspace context does not list that type.
    ''' </summary>
    Public Sub OpenWorkspaceSalesRegister(ownerForm As Form, documentType As Integer, documentCaption As String)
        Dim allowedTypes As List(Of Integer) = Nothing
        Dim workspaceCommands As List(Of SilaWorkspaceRibbonCommand) = Nothing
        BuildSalesWorkspaceContext(allowedTypes, workspaceCommands)
        If allowedTypes Is Nothing OrElse Not allowedTypes.Contains(documentType) Then
            Return
        End If

        Dim resolvedCaption As String = If(String.IsNullOrWhiteSpace(documentCaption), GetFatoraTitleByDocumentType(documentType), documentCaption.Trim())
        ' The form runs in workspace mode with its own ribbon hidden, is limited to the single
        ' requested type, and receives the sales workspace commands built above.
        Dim frm As New FrmSearchFatora() With {
            .WorkspaceMode = True,
            .ShowWorkspaceRibbon = False,
            .ModuleType = SalesModuleType,
            .ModuleDocumentTypes = {documentType},
            .WorkspaceRibbonCommands = workspaceCommands,
            .DocumentType_Sheet = documentType
        }
        AddHandler frm.ModuleFatoraRequested, AddressOf FrmSearchFatora_ModuleFatoraRequested
        ' The lambda adapts the two-argument event to the three-argument handler by always passing
        ' 0 as the third argument.
        AddHandler frm.ModuleReportRequested, Sub(sender, reportCode) FrmSearchFatora_ModuleReportRequested(sender, reportCode, 0)
        OpenFormInMainTab(frm, resolvedCaption, ownerForm, Nothing)
    End Sub

End Class
