' Runs the main ribbon form as a tabbed MDI workspace: a permanent home tab, module root forms
' with their floating child forms, and the route and shortcut state tied to them. Dictionaries
' keyed by form record each form's root, registered route, floating state and last-focused child,
' and every close path must clear them. Startup runs in order: Shown posts
' InitializeWorkspaceShellAfterShown, which lays out the shell and then prepares the session.
' Selecting a tab maps the page to its module root, swaps the active module view and sets the
' current route. Stored shortcuts are rebuilt from catalog commands, permissions and sheet data.
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports DevExpress.Data.Utils
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPivotGrid.Data
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Design
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraTreeList
Imports TelvaBex.ACC
Imports TelvaBex.HR

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Cleanup for a closed top-level module form. The handlers are removed and the form is dropped
    ''' from every per-form dictionary, so no bookkeeping still points at the closed form.
    ''' </summary>
    Private Sub WorkspaceTopLevelForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        Dim frm As Form = TryCast(sender, Form)
        If frm IsNot Nothing Then
            RemoveHandler frm.FormClosing, AddressOf WorkspaceTopLevelForm_FormClosing
            RemoveHandler frm.FormClosed, AddressOf WorkspaceTopLevelForm_FormClosed
            RemoveHandler frm.KeyDown, AddressOf WorkspaceTopLevelForm_KeyDown
            _workspaceModuleForms.Remove(frm)
            _workspaceNavigationService.Remove(frm)
            _workspaceFormRoots.Remove(frm)
            _workspaceRoutes.Remove(frm)
            UnregisterWorkspaceLiteFormModule(frm)
            _workspaceLastFocusedFloatingForm.Remove(frm)
            _workspaceFloatingWindowStates.Remove(frm)
        End If

        ' If the closed form was the active module, the first remaining undisposed module form
        ' becomes active, or Nothing when none is left.
        If ReferenceEquals(frm, _workspaceActiveModuleForm) Then
            _workspaceActiveModuleForm = _workspaceModuleForms.FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso Not candidate.IsDisposed)
        End If

        ' With no module forms left in workspace mode, the home tab is brought back so the shell
        ' is never empty.
        If UseSilaWorkspace AndAlso _workspaceModuleForms.Count = 0 Then
            ShowWorkspaceHome()
        End If

        ' A private shell refresh that was waiting is scheduled again now that the set of open
        ' forms has changed.
        If _privateShellRefreshPending Then
            SchedulePrivateFeaturePresentation()
        End If
    End Sub

    ''' <summary>
    ''' Cleanup for a closed child (floating) form. Its owning root is read before the root mapping
    ''' is removed, because the root decides the route and the cache entry updated at the end.
    ''' </summary>
    Private Sub WorkspaceChildForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        Dim child = TryCast(sender, Form)
        If child Is Nothing Then Exit Sub
        Dim ownerRoot As Form = Nothing
        _workspaceFormRoots.TryGetValue(child, ownerRoot)
        RemoveHandler child.VisibleChanged, AddressOf WorkspaceInteractionChanged
        RemoveHandler child.SizeChanged, AddressOf WorkspaceInteractionChanged
        RemoveHandler child.FormClosed, AddressOf WorkspaceChildForm_FormClosed
        RemoveHandler child.Shown, AddressOf WorkspaceFloatingChild_Shown
        RemoveHandler child.KeyDown, AddressOf WorkspaceTopLevelForm_KeyDown
        _workspaceHiddenFloatingForms.Remove(child)
        _workspaceFloatingWindowStates.Remove(child)

        ' The matching keys are copied into an array first, so the dictionary is not changed while
        ' it is being enumerated. A child can be the last-focused form of more than one root, so
        ' every matching entry is removed.
        For Each focusedRoot In _workspaceLastFocusedFloatingForm.
            Where(Function(pair) ReferenceEquals(pair.Value, child)).
            Select(Function(pair) pair.Key).
            ToArray()

            _workspaceLastFocusedFloatingForm.Remove(focusedRoot)
        Next

        _workspaceFormRoots.Remove(child)
        _workspaceRoutes.Remove(child)
        UnregisterWorkspaceLiteFormModule(child)
        UpdateWorkspaceInteractionState()

        ' Focus returns to the owner: when the owner is the home form the route is cleared,
        ' otherwise the owner's route is used. WorkspaceRouteForForm returns Nothing for a null
        ' owner.
        SetWorkspaceCurrentRoute(If(ReferenceEquals(ownerRoot, _workspaceHomeForm), Nothing, WorkspaceRouteForForm(ownerRoot)))
        If ownerRoot IsNot Nothing AndAlso Not ReferenceEquals(ownerRoot, _workspaceHomeForm) Then
            Dim ownerDefinition = GetWorkspaceModuleDefinition(ownerRoot)
            ' The analytics cache is invalidated under the module's definition key. The owner's
            ' full type name is used when the form has no definition or the key is blank.
            SilaWorkspaceAnalyticsSnapshotCache.InvalidateModule(If(ownerDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ownerDefinition.Key), ownerDefinition.Key, ownerRoot.GetType().FullName))
        End If
    End Sub

    ''' <summary>
    ''' Closes every module form in turn, then resets all workspace state and closes the home tab.
    ''' If a form is still undisposed after Close (for example, its closing was cancelled), the
    ''' method returns at once and leaves all dictionaries and the home tab as they were.
    ''' </summary>
    Private Sub CloseWorkspaceActiveModule()
        For Each item In _workspaceModuleForms.ToArray()
            If item IsNot Nothing AndAlso Not item.IsDisposed Then
                item.Close()
            End If

            If item IsNot Nothing AndAlso Not item.IsDisposed Then
                Exit Sub
            End If
        Next

        _workspaceActiveModuleForm = Nothing

        _workspaceModuleForms.Clear()
        _workspaceFormRoots.Clear()
        _workspaceRoutes.Clear()
        _workspaceHiddenFloatingForms.Clear()
        _workspaceLastFocusedFloatingForm.Clear()
        _workspaceFloatingWindowStates.Clear()
        _workspacePendingCommandRoot = Nothing
        _workspacePendingCommandForms = Nothing
        _workspaceNavigationService.Clear()
        _workspacePreparedSessionKey = String.Empty
        CloseWorkspaceHomeTab()
    End Sub

    ''' <summary>
    ''' Ctrl+Home inside a top-level workspace form returns to the home tab. Handled and
    ''' SuppressKeyPress stop the form from also acting on the key.
    ''' </summary>
    Private Sub WorkspaceTopLevelForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Control AndAlso e.KeyCode = Keys.Home Then
            e.Handled = True
            e.SuppressKeyPress = True
            ShowWorkspaceHome()
        End If
    End Sub

    ''' <summary>
    ''' Re-applies the shell layout when pnlNewShell changes visibility. This is skipped during main
    ''' shell transitions, so the layout is not rebuilt halfway through a switch.
    ''' </summary>
    Private Sub WorkspaceShellVisibilityChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pnlNewShell.VisibleChanged
        If Not UseSilaWorkspace OrElse IsMainShellTransitioning Then Exit Sub
        EnsureWorkspaceShellLayout()
    End Sub

    Private Sub WorkspaceMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If Not UseSilaWorkspace Then Exit Sub
        ' BeginInvoke defers initialization until the message loop runs again after Shown, so
        ' layout and session work start once the form is on screen.
        BeginInvoke(New MethodInvoker(AddressOf InitializeWorkspaceShellAfterShown))
    End Sub

    Private Sub InitializeWorkspaceShellAfterShown()
        If IsDisposed OrElse Not UseSilaWorkspace Then Exit Sub
        EnsureWorkspaceShellLayout()
        EnsureWorkspaceSessionPrepared()
    End Sub

    ''' <summary>
    ''' In classic mode the tabbed MDI manager is detached from this form and its back colour is no
    ''' longer applied. In workspace mode the manager is attached and the side panels, logo and
    ''' company label are hidden. The status bar gets back its captured classic visibility, or is
    ''' shown when nothing was captured.
    ''' </summary>
    Private Sub EnsureWorkspaceShellLayout()
        If IsDisposed Then Exit Sub
        If Not UseSilaWorkspace Then
            If XtraTabbedMdiManager1 IsNot Nothing Then XtraTabbedMdiManager1.Appearance.Options.UseBackColor = False
            If XtraTabbedMdiManager1 IsNot Nothing Then XtraTabbedMdiManager1.MdiParent = Nothing
            Exit Sub
        End If

        If XtraTabbedMdiManager1 IsNot Nothing AndAlso Not ReferenceEquals(XtraTabbedMdiManager1.MdiParent, Me) Then
            XtraTabbedMdiManager1.MdiParent = Me
        End If
        ApplyWorkspaceTabSurfaceTheme()
        ApplyWorkspaceMainTitleBar()
        RibbonStatusBar1.Visible = If(ClassicMainShellStateCaptured, ClassicRibbonStatusBarVisible, True)
        SidePanelLeft.Visible = False
        SidePanel2.Visible = False
        SidePanel1.Visible = False
        LblSysCompanyName.Visible = False
        PictureEditLogo.Visible = False
        SidePanelFill.Visible = False

        EnsureWorkspaceHomeTab()
    End Sub

    ''' <summary>
    ''' Clears the lite ribbon projection and the current route before selecting home, so no
    ''' module's commands or route remain active on the home tab.
    ''' </summary>
    Private Sub ShowWorkspaceHome()
        EnsureWorkspaceHomeTab()
        ResetWorkspaceLiteRibbonProjection()
        SetWorkspaceCurrentRoute(Nothing)
        If _workspaceHomeForm IsNot Nothing AndAlso Not _workspaceHomeForm.IsDisposed Then
            _workspaceHomeForm.WindowState = FormWindowState.Maximized
            SelectWorkspaceTabPage(_workspaceHomeForm)
        End If
        EnsureWorkspaceSessionPrepared()
    End Sub

    ''' <summary>
    ''' Runs the session preparation once per session key, comparing keys case-insensitively. A
    ''' missing or blank key does nothing, so preparation waits until a session exists.
    ''' </summary>
    Private Sub EnsureWorkspaceSessionPrepared()
        Dim sessionContext = VelratoSessionContext.Current
        Dim sessionKey = If(sessionContext Is Nothing, String.Empty, sessionContext.CacheKey)
        If String.IsNullOrWhiteSpace(sessionKey) OrElse String.Equals(_workspacePreparedSessionKey, sessionKey, StringComparison.OrdinalIgnoreCase) Then
            Exit Sub
        End If

        _workspacePreparedSessionKey = sessionKey
        ' The catalog is rebuilt only when it was built for a different session. The reference
        ' warmup starts on every new prepared key, and its handle is kept in
        ' _workspaceHomePreparation.
        If _workspaceCatalogSessionKey <> sessionKey Then RefreshWorkspaceCatalog()
        _workspaceHomePreparation = BeginWorkspaceReferenceWarmup()
    End Sub

    ''' <summary>
    ''' Creates the home form on first use or after it was disposed; otherwise it reattaches
    ''' workspaceHome and shows the form again if hidden. The MDI parent is set before the form is
    ''' shown, so the form opens as a tab page and not as a free window.
    ''' </summary>
    Private Sub EnsureWorkspaceHomeTab()
        If Not UseSilaWorkspace OrElse IsDisposed Then Exit Sub

        SilaWorkspacePerformanceTrace.StartUiMonitoring(Me)
        If XtraTabbedMdiManager1 IsNot Nothing AndAlso Not ReferenceEquals(XtraTabbedMdiManager1.MdiParent, Me) Then
            XtraTabbedMdiManager1.MdiParent = Me
        End If

        If _workspaceHomeForm Is Nothing OrElse _workspaceHomeForm.IsDisposed Then
            _workspaceHomeForm = New FrmWorkspaceHomePage()
            _workspaceHomeForm.AttachHomeControl(workspaceHome)
            _workspaceHomeForm.MdiParent = Me
            _workspaceHomeForm.WindowState = FormWindowState.Maximized
            _workspaceHomeForm.Show()
        Else
            _workspaceHomeForm.AttachHomeControl(workspaceHome)
            If Not _workspaceHomeForm.Visible Then _workspaceHomeForm.Show()
        End If

        ApplyWorkspaceHomeTabPresentation()
    End Sub

    ''' <summary>
    ''' Sets up the home tab page: fixed caption and tooltip, no close button, no pinning, width
    ''' capped at 180. If the tab page is not found yet, the method does nothing.
    ''' </summary>
    Private Sub ApplyWorkspaceHomeTabPresentation()
        If _workspaceHomeForm Is Nothing OrElse _workspaceHomeForm.IsDisposed OrElse XtraTabbedMdiManager1 Is Nothing Then Exit Sub

        Dim tabPage = FindWorkspaceTabPage(_workspaceHomeForm)
        If tabPage Is Nothing Then Exit Sub

        tabPage.Text = "الرئيسية"
        tabPage.ShowCloseButton = DefaultBoolean.False
        tabPage.AllowPin = False
        tabPage.MaxTabPageWidth = 180
        tabPage.Tooltip = "الرئيسية"

        ' The icon source is IconOptions.Image when set, otherwise the form's Icon. The resized
        ' copy is rebuilt only when that source object changes or no cached image exists.
        Dim sourceIcon As Object = If(IconOptions?.Image, CObj(Icon))
        If Not ReferenceEquals(sourceIcon, _workspaceHomeTabImageSource) OrElse _workspaceHomeTabImage Is Nothing Then
            Dim previousImage = _workspaceHomeTabImage
            _workspaceHomeTabImage = If(TypeOf sourceIcon Is Image,
                                        ResizeWorkspaceTabImage(CType(sourceIcon, Image)),
                                        ResizeWorkspaceTabIcon(TryCast(sourceIcon, System.Drawing.Icon)))
            _workspaceHomeTabImageSource = sourceIcon
            tabPage.Image = _workspaceHomeTabImage
            ' The old image is disposed only after the tab page holds the new one, so the tab
            ' never shows a disposed image.
            If previousImage IsNot Nothing Then previousImage.Dispose()
        ElseIf Not ReferenceEquals(tabPage.Image, _workspaceHomeTabImage) Then
            tabPage.Image = _workspaceHomeTabImage
        End If
    End Sub

    ''' <summary>
    ''' The home control is detached before Close so it outlives the home form and can be attached
    ''' again by EnsureWorkspaceHomeTab. The cached tab image and its source are then cleared, and
    ''' the MDI manager is released from this form.
    ''' </summary>
    Private Sub CloseWorkspaceHomeTab()
        If _workspaceHomeForm IsNot Nothing AndAlso Not _workspaceHomeForm.IsDisposed Then
            If pnlNewShell IsNot Nothing AndAlso Not pnlNewShell.IsDisposed Then
                _workspaceHomeForm.DetachHomeControl(pnlNewShell)
            End If
            _workspaceHomeForm.PrepareForWorkspaceShutdown()
            _workspaceHomeForm.Close()
        End If
        _workspaceHomeForm = Nothing
        If _workspaceHomeTabImage IsNot Nothing Then _workspaceHomeTabImage.Dispose()
        _workspaceHomeTabImage = Nothing
        _workspaceHomeTabImageSource = Nothing
        If XtraTabbedMdiManager1 IsNot Nothing Then XtraTabbedMdiManager1.MdiParent = Nothing
    End Sub

    ''' <summary>
    ''' Ctrl+Shift+W closes the open tabs in any mode, while Ctrl+Home goes home only in workspace
    ''' mode. Returning True stops further handling of the key; any other key goes to the base
    ''' implementation.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = (Keys.W Or Keys.Control Or Keys.Shift) Then
            CloseOpenTabs(Nothing)
            Return True
        ElseIf UseSilaWorkspace AndAlso keyData = (Keys.Home Or Keys.Control) Then
            ShowWorkspaceHome()
            Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Forwards a tab change to the selection sync, ignoring it outside workspace mode, during
    ''' shell transitions, or when no live child form is selected.
    ''' </summary>
    Private Sub WorkspaceTabs_SelectedPageChanged(ByVal sender As Object, ByVal e As EventArgs) Handles XtraTabbedMdiManager1.SelectedPageChanged
        If Not UseSilaWorkspace OrElse IsMainShellTransitioning Then Exit Sub
        If XtraTabbedMdiManager1.SelectedPage Is Nothing Then Exit Sub

        Dim selectedForm = XtraTabbedMdiManager1.SelectedPage.MdiChild
        If selectedForm Is Nothing OrElse selectedForm.IsDisposed Then Exit Sub
        SynchronizeWorkspaceActiveSelection(selectedForm)
    End Sub

    Private Sub SynchronizeWorkspaceActiveSelection(ByVal selectedForm As Form)
        ' _workspaceSynchronizingSelection blocks re-entry, since activating or deactivating views
        ' may change the selected page again while this method is running.
        If Not UseSilaWorkspace OrElse selectedForm Is Nothing OrElse selectedForm.IsDisposed OrElse _workspaceSynchronizingSelection Then Exit Sub

        _workspaceSynchronizingSelection = True
        Dim selectionWatch = Stopwatch.StartNew()
        Dim selectionTrace = If(ReferenceEquals(selectedForm, _workspaceHomeForm), "Home", selectedForm.Name)
        Try
            Dim previousModuleForm = _workspaceActiveModuleForm
            ' Selecting home deactivates the previous module and clears the active module and
            ' route. Exit Sub inside Try still runs Finally, so the guard flag is reset and the
            ' timing is logged.
            If ReferenceEquals(selectedForm, _workspaceHomeForm) Then
                DeactivateWorkspaceModuleView(previousModuleForm)
                _workspaceActiveModuleForm = Nothing
                ResetWorkspaceLiteRibbonProjection()
                SynchronizeWorkspaceFloatingForms(_workspaceHomeForm)
                SetWorkspaceCurrentRoute(Nothing)
                Exit Sub
            End If

            SyncWorkspaceLiteRibbonToForm(selectedForm)
            ' A selected floating child maps to its module root, so selecting a child tab
            ' activates the module that owns it. Without a root, nothing changes.
            Dim root = GetOrRegisterWorkspaceRoot(selectedForm)
            If root Is Nothing Then Exit Sub

            ' Switching between forms of the same module skips deactivation and reactivation. For
            ' example, if root A is active and A's child tab is selected, root equals A, so only
            ' the route, the navigation order and the floating forms are refreshed.
            Dim keepsCurrentOwner = ReferenceEquals(previousModuleForm, root)
            If previousModuleForm IsNot Nothing AndAlso Not keepsCurrentOwner Then
                DeactivateWorkspaceModuleView(previousModuleForm)
            End If

            _workspaceActiveModuleForm = root
            _workspaceNavigationService.Touch(root)
            SetWorkspaceCurrentRoute(WorkspaceRouteForForm(root))
            SynchronizeWorkspaceFloatingForms(root)
            If Not keepsCurrentOwner Then ActivateWorkspaceModuleView(root)
        Finally
            selectionWatch.Stop()
            SilaWorkspacePerformanceTrace.Write("navigation.select", selectionTrace, $"durationMs={selectionWatch.ElapsedMilliseconds}")
            SilaWorkspacePerformanceTrace.WriteResourceSnapshot("navigation.select.resources", selectionTrace)
            _workspaceSynchronizingSelection = False
        End Try
    End Sub

    ''' <summary>
    ''' Increments the refresh version atomically, so a shortcut request started before this call
    ''' fails IsWorkspaceShortcutRequestCurrent. The home view is then rebound to the emptied
    ''' collection, so stale shortcuts disappear at once.
    ''' </summary>
    Private Sub InvalidateWorkspaceShortcutSession()
        Threading.Interlocked.Increment(_workspaceShortcutRefreshVersion)
        _workspaceShortcutSessionKey = Nothing
        _workspaceResolvedShortcuts.Clear()
        _workspaceShortcutSheets.Clear()
        _workspaceShortcutDocumentTypeNames.Clear()
        If workspaceHome IsNot Nothing AndAlso Not workspaceHome.IsDisposed Then
            workspaceHome.BindShortcuts(_workspaceResolvedShortcuts)
        End If
        InvalidateWorkspaceShortcutBinders()
    End Sub

    ''' <summary>
    ''' A request counts as current only if no invalidation happened since it started, its session
    ''' key is still current and matches the stored identity case-insensitively, and the shell and
    ''' home view are still alive. For example, a request taken at version 4 returns False once an
    ''' invalidation has raised the counter to 5.
    ''' </summary>
    Private Function IsWorkspaceShortcutRequestCurrent(ByVal requestVersion As Integer, ByVal sessionKey As VelratoWorkspaceShortcutSessionKey) As Boolean
        Return requestVersion = _workspaceShortcutRefreshVersion AndAlso
            UseSilaWorkspace AndAlso
            Not IsDisposed AndAlso
            sessionKey IsNot Nothing AndAlso
            sessionKey.IsCurrent() AndAlso
            _workspaceShortcutSessionKey IsNot Nothing AndAlso
            String.Equals(_workspaceShortcutSessionKey.Identity, sessionKey.Identity, StringComparison.OrdinalIgnoreCase) AndAlso
            workspaceHome IsNot Nothing AndAlso
            Not workspaceHome.IsDisposed
    End Function

    Private Sub InvalidateWorkspaceShortcutBinders()
        For Each binder In _workspaceShortcutBinders.Values.ToArray()
            If binder IsNot Nothing Then binder.InvalidateCandidates()
        Next
    End Sub

    ''' <summary>
    ''' Stores a copy, so later changes to the caller's descriptor cannot alter the current route;
    ''' Nothing clears it. The shortcut action is refreshed after every change.
    ''' </summary>
    Friend Sub SetWorkspaceCurrentRoute(ByVal route As SilaWorkspaceRouteDescriptor)
        _workspaceCurrentRoute = If(route Is Nothing, Nothing, route.Copy())
        UpdateWorkspaceShortcutAction()
    End Sub

    ''' <summary>
    ''' Needs a resolved module and positive document type and sheet ID. A missing command name
    ''' falls back to the module's command for that document type. If none is found, the current
    ''' route stays as it was.
    ''' </summary>
    Friend Sub SetWorkspaceDocumentRoute(ByVal ownerForm As Form, ByVal documentType As Integer, ByVal sheetID As Integer, Optional ByVal sourceCommandName As String = Nothing)
        Dim definition = GetWorkspaceModuleForOwner(ownerForm)
        If definition Is Nothing OrElse documentType <= 0 OrElse sheetID <= 0 Then Exit Sub
        If String.IsNullOrWhiteSpace(sourceCommandName) Then
            Dim command = FindWorkspaceDocumentCommand(definition, documentType)
            If command IsNot Nothing Then sourceCommandName = WorkspaceCommandName(command)
        End If
        If String.IsNullOrWhiteSpace(sourceCommandName) Then Exit Sub

        SetWorkspaceCurrentRoute(New SilaWorkspaceRouteDescriptor With {.TargetKind = SilaWorkspaceShortcutTargetKind.DocumentBook, .ModuleKey = definition.Key, .SourceCommandName = sourceCommandName, .DocumentType = documentType, .SheetID = sheetID})
    End Sub

    ''' <summary>
    ''' The command name is trimmed before it is stored. Document type defaults to 0 for routes that
    ''' are not tied to a document.
    ''' </summary>
    Friend Sub SetWorkspaceCommandRoute(ByVal ownerForm As Form, ByVal sourceCommandName As String, ByVal targetKind As SilaWorkspaceShortcutTargetKind, Optional ByVal documentType As Integer = 0)
        Dim definition = GetWorkspaceModuleForOwner(ownerForm)
        If definition Is Nothing OrElse String.IsNullOrWhiteSpace(sourceCommandName) Then Exit Sub

        SetWorkspaceCurrentRoute(New SilaWorkspaceRouteDescriptor With {
            .TargetKind = targetKind,
            .ModuleKey = definition.Key,
            .SourceCommandName = sourceCommandName.Trim(),
            .DocumentType = documentType})
    End Sub

    ''' <summary>
    ''' Invalid routes are ignored. A valid one replaces any route already registered for the form,
    ''' and a copy is stored.
    ''' </summary>
    Private Sub RegisterWorkspaceRoute(ByVal frm As Form, ByVal route As SilaWorkspaceRouteDescriptor)
        If frm Is Nothing OrElse route Is Nothing OrElse Not route.IsValid Then Exit Sub
        _workspaceRoutes(frm) = route.Copy()
    End Sub

    ''' <summary>
    ''' The registered route wins. Otherwise the module root's definition route is used and
    ''' registered for the next lookup. Copies are returned so callers cannot change the stored
    ''' route.
    ''' </summary>
    Private Function WorkspaceRouteForForm(ByVal frm As Form) As SilaWorkspaceRouteDescriptor
        If frm Is Nothing OrElse frm.IsDisposed Then Return Nothing

        Dim storedRoute As SilaWorkspaceRouteDescriptor = Nothing
        If _workspaceRoutes.TryGetValue(frm, storedRoute) AndAlso storedRoute IsNot Nothing AndAlso storedRoute.IsValid Then
            Return storedRoute.Copy()
        End If

        Dim moduleRoot = TryCast(frm, ISilaWorkspaceModuleRoot)
        If moduleRoot IsNot Nothing AndAlso moduleRoot.ModuleDefinition IsNot Nothing Then
            storedRoute = moduleRoot.ModuleDefinition.Route
            RegisterWorkspaceRoute(frm, storedRoute)
            If storedRoute IsNot Nothing Then Return storedRoute.Copy()
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Child forms resolve to their root first, and an unresolved form is used as is. Only forms
    ''' that implement ISilaWorkspaceModuleRoot with a definition yield a module.
    ''' </summary>
    Private Function GetWorkspaceModuleForOwner(ByVal ownerForm As Form) As VelratoWorkspaceModuleDefinition
        Dim root = ResolveWorkspaceRoot(ownerForm)
        If root Is Nothing Then root = ownerForm

        Dim moduleRoot = TryCast(root, ISilaWorkspaceModuleRoot)
        If moduleRoot IsNot Nothing AndAlso moduleRoot.ModuleDefinition IsNot Nothing Then
            Return moduleRoot.ModuleDefinition
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds a stored shortcut into a displayable one, or returns Nothing when it no longer
    ''' applies. It returns Nothing for an invalid route, a module-application target, a missing
    ''' command or ribbon item, denied execution, or a sheet that is not allowed or does not match.
    ''' </summary>
    Private Function ResolveWorkspaceShortcut(ByVal storedShortcut As SilaWorkspaceShortcutDefinition,
                                              Optional ByVal authorizationCache As IDictionary(Of String, SilaWorkspaceAuthorizationSnapshot) = Nothing) As SilaWorkspaceShortcutDefinition
        If storedShortcut Is Nothing OrElse storedShortcut.Route Is Nothing OrElse Not storedShortcut.Route.IsValid Then Return Nothing

        Dim route = storedShortcut.Route
        If route.TargetKind = SilaWorkspaceShortcutTargetKind.ModuleApplication Then Return Nothing

        ' Apart from group shortcuts, a book command stored under a target other than DocumentBook
        ' is rejected.
        If route.TargetKind <> SilaWorkspaceShortcutTargetKind.DocumentBook AndAlso Not storedShortcut.IsGroupShortcut AndAlso SilaWorkspaceDocumentCommandResolver.IsBookCommand(route.SourceCommandName) Then
            Return Nothing
        End If

        Dim moduleDefinition = ResolveWorkspaceShortcutModule(route)
        Dim moduleAccess As SilaWorkspaceAuthorizationSnapshot = Nothing
        ' Module authorization is refreshed once per module key and stored in the shared cache, so
        ' resolving many shortcuts of one module refreshes it once. Group shortcuts skip this
        ' step.
        If Not storedShortcut.IsGroupShortcut AndAlso moduleDefinition IsNot Nothing Then
            If authorizationCache Is Nothing OrElse Not authorizationCache.TryGetValue(moduleDefinition.Key, moduleAccess) Then
                moduleAccess = RefreshWorkspaceAuthorization(moduleDefinition)
                If authorizationCache IsNot Nothing AndAlso moduleAccess IsNot Nothing Then authorizationCache(moduleDefinition.Key) = moduleAccess
            End If
        End If

        Dim commandAccess = SilaPermissionEvaluator.EvaluateLegacyPermission(route.SourceCommandName, True)
        If Not commandAccess.ExecuteAllowed Then Return Nothing

        Dim moduleCaption = If(moduleDefinition Is Nothing, route.ModuleKey, moduleDefinition.Caption)
        Dim resolved As New SilaWorkspaceShortcutDefinition With {
            .WorkspaceShortcutID = storedShortcut.WorkspaceShortcutID,
            .IsGroupShortcut = storedShortcut.IsGroupShortcut,
            .UserNo = storedShortcut.UserNo,
            .DisplayOrder = storedShortcut.DisplayOrder,
            .Route = route.Copy(),
            .Description = moduleCaption
        }

        Dim command = FindWorkspaceCommand(moduleDefinition, route.SourceCommandName)
        ' The catalog command supplies the caption, images and enabled state. When the module has
        ' no such command, the ribbon item with the same name is used instead.
        Dim item = If(command Is Nothing, FindWorkspaceRibbonItem(route.SourceCommandName), command.SourceItem)
        If item Is Nothing Then Return Nothing

        resolved.Caption = If(command Is Nothing, item.Caption, command.Caption)
        resolved.SvgImage = If(command Is Nothing, item.ImageOptions.SvgImage, command.SvgImage)
        resolved.RasterImage = If(command Is Nothing, WorkspaceCatalogRasterImage(item), command.RasterImage)
        resolved.Allowed = commandAccess.DisplayAllowed
        ' ExecuteAllowed is already True at this point (denied commands returned earlier), so the
        ' enabled state here comes from the command's Enabled flag or the ribbon item's baseline.
        resolved.Enabled = commandAccess.ExecuteAllowed AndAlso If(command Is Nothing, GetItemBaseline(item), command.Enabled)

        If route.TargetKind = SilaWorkspaceShortcutTargetKind.DocumentBook Then
            If Not WorkspaceShortcutSheetAllowed(route.SheetID) Then Return Nothing

            Dim sheet = LoadWorkspaceSheet(route.SheetID, route.DocumentType)
            ' The sheet must load and its DocumentType must equal the route's; otherwise the
            ' shortcut is dropped.
            If sheet Is Nothing OrElse CInt(OBJ.ToDec(sheet("DocumentType"), Nothing)) <> route.DocumentType Then Return Nothing

            resolved.Caption = Convert.ToString(sheet("SheetName")).Trim()
            Dim documentTypeName = Convert.ToString(sheet("DocumentTypeName")).Trim()
            ' For example, with type name "Invoices" and module caption "Sales", the description
            ' becomes "Invoices  |  Sales". An empty type name leaves just "Sales".
            resolved.Description = If(documentTypeName.Length = 0, moduleCaption, $"{documentTypeName}  |  {moduleCaption}")
        ElseIf route.TargetKind = SilaWorkspaceShortcutTargetKind.Report AndAlso route.DocumentType > 0 Then
            Dim documentTypeName As String = Nothing
            ' Report shortcuts with a document type add the cached type name when one is known.
            ' For example, caption "Summary" with type "Invoices" becomes "Summary - Invoices".
            ' Without a cached name, both caption and description stay unchanged.
            If _workspaceShortcutDocumentTypeNames.TryGetValue(route.DocumentType, documentTypeName) AndAlso Not String.IsNullOrWhiteSpace(documentTypeName) Then
                resolved.Caption &= " - " & documentTypeName.Trim()
                resolved.Description = $"{documentTypeName.Trim()}  |  {moduleCaption}"
            End If
        End If

        Return resolved
    End Function

    ''' <summary>
    ''' Looks the module up in the catalog by key first. Failing that, it takes the first module in
    ''' WorkspaceModules.Values that contains a command with the route's name.
    ''' </summary>
    Private Function ResolveWorkspaceShortcutModule(ByVal route As SilaWorkspaceRouteDescriptor) As VelratoWorkspaceModuleDefinition
        If route Is Nothing Then Return Nothing
        Dim definition = GetWorkspaceCatalogModule(route.ModuleKey)
        If definition Is Nothing AndAlso Not String.IsNullOrWhiteSpace(route.SourceCommandName) Then
            definition = WorkspaceModules.Values.FirstOrDefault(Function(item) FindWorkspaceCommand(item, route.SourceCommandName) IsNot Nothing)
        End If
        Return definition
    End Function

    ''' <summary>
    ''' Flattens all groups, skipping null groups and command lists, and returns the first command
    ''' whose name matches case-insensitively. It returns Nothing for a null module or a blank name.
    ''' </summary>
    Private Function FindWorkspaceCommand(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition, ByVal sourceCommandName As String) As VelratoWorkspaceCommandDefinition
        If moduleDefinition Is Nothing OrElse moduleDefinition.Groups Is Nothing OrElse String.IsNullOrWhiteSpace(sourceCommandName) Then Return Nothing
        Return moduleDefinition.Groups.
            Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
            SelectMany(Function(group) group.Commands).
            FirstOrDefault(Function(command) command IsNot Nothing AndAlso String.Equals(WorkspaceCommandName(command), sourceCommandName, StringComparison.OrdinalIgnoreCase))
    End Function
End Class
