' Keeps the floating forms that the workspace mode attaches to module roots in step with the
' selected root, and decorates the MDI tabs that host root forms. Each floating form maps to its
' root in _workspaceFormRoots. Switching roots hides the floating forms of other roots and shows
' those of the active one. Forms opened by a command are adopted either at once, by comparing open
' forms before and after the command, or by a 90 ms timer that runs for up to four seconds. Tab
' images are resized, cached per form and disposed when the form or the main form is disposed.
Imports System.ServiceProcess
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraBars.Ribbon.ViewInfo
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraTabbedMdi
Imports TelvaBex.VelratoErrorHandler
Imports System.Runtime.InteropServices

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Sub SynchronizeWorkspaceFloatingForms(activeRoot As Form)
        ' The flag stops re-entry, because hiding, showing and activating forms can raise events
        ' that lead back here.
        If Not UseSilaWorkspace OrElse _workspaceSynchronizingFloatingForms Then Return

        _workspaceSynchronizingFloatingForms = True

        Try
            ' A snapshot is needed because disposed entries are removed from the dictionary inside
            ' the loop.
            Dim roots = _workspaceFormRoots.ToArray()

            For Each pair In roots
                Dim frm = pair.Key
                Dim rootForm = pair.Value

                If frm Is Nothing OrElse frm.IsDisposed Then
                    _workspaceFormRoots.Remove(frm)
                    _workspaceHiddenFloatingForms.Remove(frm)
                    Continue For
                End If

                ' Roots themselves, MDI children, modal dialogs and forms of the active root stay
                ' as they are; a form that is already invisible is not added to the hidden set
                ' here, so it is not re-shown later.
                If frm Is rootForm OrElse
                   ReferenceEquals(frm.MdiParent, Me) OrElse
                   frm.Modal OrElse
                   ReferenceEquals(rootForm, activeRoot) OrElse
                   Not frm.Visible Then
                    Continue For
                End If

                ' Remembers the focused floating form per root so that switching back to that root
                ' can reactivate it.
                If frm.ContainsFocus OrElse ReferenceEquals(Form.ActiveForm, frm) Then
                    _workspaceLastFocusedFloatingForm(rootForm) = frm
                End If

                _workspaceHiddenFloatingForms.Add(frm)
                frm.Hide()
            Next

            ' With no active root every foreign floating form stays hidden and nothing is
            ' restored.
            If activeRoot Is Nothing OrElse activeRoot.IsDisposed Then Return

            ' Uses the snapshot, but only forms of the active root that were hidden here and are
            ' still alive are shown.
            Dim rootsNeedingRestore = roots.Where(Function(pair) ReferenceEquals(pair.Value, activeRoot)).Select(Function(pair) pair.Key).Where(Function(hiddenFrm) hiddenFrm IsNot Nothing AndAlso Not hiddenFrm.IsDisposed AndAlso _workspaceHiddenFloatingForms.Contains(hiddenFrm)).ToArray()
            For Each frm In rootsNeedingRestore
                _workspaceHiddenFloatingForms.Remove(frm)
                frm.Show()
            Next

            Dim lastFocusedFrm As Form = Nothing
            ' Only a form that is still visible after the restore is activated, so a form the user
            ' had already hidden keeps its state.
            If _workspaceLastFocusedFloatingForm.TryGetValue(activeRoot, lastFocusedFrm) AndAlso
               lastFocusedFrm IsNot Nothing AndAlso
               Not lastFocusedFrm.IsDisposed AndAlso
               lastFocusedFrm.Visible Then
                lastFocusedFrm.Activate()
            End If
        Finally
            ' The Finally clears the guard even if a Show or Hide throws. The interaction state is
            ' then recomputed once, after all visibility changes.
            _workspaceSynchronizingFloatingForms = False
            UpdateWorkspaceInteractionState()
        End Try
    End Sub

    Private Sub WorkspaceInteractionChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' While a synchronization runs, its Finally block does the update, so resize events raised
        ' meanwhile are ignored.
        If Not _workspaceSynchronizingFloatingForms Then
            UpdateWorkspaceInteractionState()
        End If
    End Sub

    Private Sub UpdateWorkspaceInteractionState()
        If Not UseSilaWorkspace OrElse IsDisposed OrElse Disposing Then
            Return
        End If

        ' Interaction is blocked when the main form is minimized or when any tracked form outside
        ' the active root is an MDI child or is modal.
        Dim activeRoot = GetSelectedWorkspaceRoot()
        Dim floatingBlocks = _workspaceFormRoots.Any(
            Function(pair)
                Dim frm = pair.Key
                Return Not ReferenceEquals(pair.Value, activeRoot) AndAlso
                       frm IsNot Nothing AndAlso
                       Not frm.IsDisposed AndAlso
                       (ReferenceEquals(frm.MdiParent, Me) OrElse frm.Modal)
            End Function)

        VelratoWorkspaceIdleAutoLoadCoordinator.SetInteractionBlocked(
            WindowState = FormWindowState.Minimized OrElse floatingBlocks)
    End Sub

    Private Sub WorkspaceReadCancellationCompleted(elapsedMilliseconds As Long)
        ' BeginInvoke needs a live window handle, so the callback is dropped once the form is
        ' closing or has no handle yet.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Return

        Try
            ' Marshals the chrome refresh onto the UI thread, because the completion may arrive
            ' from another thread.
            BeginInvoke(New Action(Sub()
                                       Dim activeRoot = GetSelectedWorkspaceRoot()
                                       RefreshWorkspaceActiveChrome(activeRoot)
                                   End Sub))
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Friend Sub PrepareWorkspaceOwnedForm(frm As Form, ownerForm As Form)
        ' Records the starting window state only for owned forms in workspace mode, so
        ' ActivateWorkspaceFloatingForm can restore them later.
        If UseSilaWorkspace AndAlso frm IsNot Nothing AndAlso ownerForm IsNot Nothing Then
            RememberWorkspaceFloatingWindowState(frm)
        End If
    End Sub

    Private Sub ShowWorkspaceAwareForm(frm As Form, ownerForm As Form)
        If frm Is Nothing OrElse frm.IsDisposed Then Return
        ' A refused screen is disposed at once and never shown.
        If SilaBranchMode.IsBranchDatabase Then
            If SilaBranchMode.RefuseScreen(frm, Me) Then
                frm.Dispose()
                Return
            End If
        End If

        Dim displayOwner = ownerForm

        ' Module roots are shown with their own owner; any other form is attached to a root as a
        ' floating child.
        If UseSilaWorkspace AndAlso TypeOf frm IsNot ISilaWorkspaceModuleRoot Then
            Dim selectedFloatingRoot = GetSelectedWorkspaceRoot()
            ' While a command adoption window is open, its root wins over the currently selected
            ' root. For example, a form shown 1 s after the command was issued goes to that
            ' command's root.
            If _workspacePendingCommandRoot IsNot Nothing AndAlso
               Not _workspacePendingCommandRoot.IsDisposed AndAlso
               DateTime.UtcNow <= _workspacePendingCommandUntil Then
                selectedFloatingRoot = _workspacePendingCommandRoot
            End If

            If selectedFloatingRoot IsNot Nothing AndAlso Not selectedFloatingRoot.IsDisposed Then
                RegisterWorkspaceFloatingChild(frm, selectedFloatingRoot)
                displayOwner = selectedFloatingRoot
            End If
        End If

        ' Centres against the effective owner before Show, so the form first appears over the root
        ' it belongs to.
        VelratoFormPlacement.CenterOnOwner(frm, displayOwner, False)
        frm.Show(displayOwner)
    End Sub

    Private Sub RememberWorkspaceFloatingWindowState(frm As Form)
        ' Only the first call per form records a state; later calls leave the tracked value alone.
        If frm Is Nothing OrElse frm.IsDisposed OrElse _workspaceFloatingWindowStates.ContainsKey(frm) Then Return

        Dim initialState = frm.WindowState
        ' A minimized form is stored as Normal, so restoring it never returns it to minimized.
        If initialState = FormWindowState.Minimized Then initialState = FormWindowState.Normal
        _workspaceFloatingWindowStates(frm) = initialState

        ' Removing before adding keeps a single subscription even if this runs twice for one form.
        RemoveHandler frm.SizeChanged, AddressOf WorkspaceFloatingWindowStateTrack
        AddHandler frm.SizeChanged, AddressOf WorkspaceFloatingWindowStateTrack
    End Sub

    Private Sub WorkspaceFloatingWindowStateTrack(sender As Object, e As EventArgs)
        Dim frm = TryCast(sender, Form)
        ' Minimized states are skipped, so the stored value is always the last non-minimized
        ' state, such as Maximized.
        If frm Is Nothing OrElse frm.IsDisposed OrElse frm.WindowState = FormWindowState.Minimized OrElse
           Not _workspaceFloatingWindowStates.ContainsKey(frm) Then
            Return
        End If

        _workspaceFloatingWindowStates(frm) = frm.WindowState
    End Sub

    Friend Sub ActivateWorkspaceFloatingForm(frm As Form)
        If frm Is Nothing OrElse frm.IsDisposed Then Return

        If frm.WindowState = FormWindowState.Minimized Then
            ' When the form is not tracked, TryGetValue leaves the default value, which is Normal.
            ' A tracked Maximized form comes back maximized.
            Dim restoreState = FormWindowState.Normal
            _workspaceFloatingWindowStates.TryGetValue(frm, restoreState)
            If restoreState = FormWindowState.Minimized Then
                restoreState = FormWindowState.Normal
            End If
            frm.WindowState = restoreState
        End If

        frm.BringToFront()
        frm.Activate()
    End Sub

    Private Sub CaptureWorkspaceMainTitleBarState()
        ' Captures the classic ribbon visibility only once per apply/restore cycle, so a second
        ' apply cannot overwrite it with the already hidden value.
        If _workspaceMainTitleBarStateCaptured OrElse RibbonControl1 Is Nothing Then Exit Sub
        _classicRibbonVisibility = RibbonVisibility
        _workspaceMainTitleBarStateCaptured = True
    End Sub

    Private Sub ApplyWorkspaceMainTitleBar()
        If RibbonControl1 Is Nothing Then Exit Sub
        CaptureWorkspaceMainTitleBarState()

        BarWorkspaceSkin.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        BarWorkspacePalette.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        UpdateWorkspaceShortcutAction()

        ' The ribbon control stays assigned and visible while its visibility is set to Hidden; the
        ' workspace skin and palette items are switched on first.
        Ribbon = RibbonControl1
        RibbonControl1.Visible = True
        RibbonVisibility = DevExpress.XtraBars.Ribbon.RibbonVisibility.Hidden
    End Sub

    Private Sub RestoreWorkspaceMainTitleBar()
        If RibbonControl1 Is Nothing Then Exit Sub

        BarWorkspaceSkin.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        BarWorkspacePalette.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        BarWorkspaceShortcut.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        Ribbon = RibbonControl1
        ' The captured visibility is restored only if one was taken, and the flag is reset so the
        ' next apply captures again.
        If _workspaceMainTitleBarStateCaptured Then
            RibbonVisibility = _classicRibbonVisibility
            _workspaceMainTitleBarStateCaptured = False
        End If
    End Sub

    Private Sub EnsureWorkspaceMdiAdoptionTimer()
        ' Created lazily and reused; calling Start on a running timer keeps it running.
        If _workspaceMdiAdoptionTimer Is Nothing Then
            _workspaceMdiAdoptionTimer = New Timer() With {.Interval = 90}
            AddHandler _workspaceMdiAdoptionTimer.Tick, AddressOf WorkspaceMdiAdoptionTimer_Tick
        End If

        _workspaceMdiAdoptionTimer.Start()
    End Sub

    Friend Sub BeginWorkspaceCommandAdoption(ownerForm As Form)
        Dim rootForm = ResolveWorkspaceRoot(ownerForm)
        ' Falls back to the owner itself when it is a module form that is not mapped to a root
        ' through the owner chain.
        If rootForm Is Nothing AndAlso _workspaceModuleForms.Contains(ownerForm) Then
            rootForm = ownerForm
        End If

        If rootForm Is Nothing Then Exit Sub

        _workspacePendingCommandRoot = rootForm
        ' Snapshots the forms already open, so only forms created after this call can be adopted
        ' by the pending root.
        _workspacePendingCommandForms = New HashSet(Of Form)(My.Application.OpenForms.Cast(Of Form)())
        _workspacePendingCommandUntil = DateTime.UtcNow.AddSeconds(4)
        EnsureWorkspaceMdiAdoptionTimer()
    End Sub

    Friend Shared Function WorkspaceShortcutCommandPermitted(commandName As String) As Boolean
        ' The report studio command is decided by its own availability check, not by the legacy
        ' permission evaluator.
        If String.Equals(commandName, "BarReportStudio", StringComparison.OrdinalIgnoreCase) Then
            Return ReportStudioCommandAvailable()
        End If

        Return SilaPermissionEvaluator.EvaluateLegacyPermission(commandName, True).ExecuteAllowed
    End Function

    Friend Shared Function CanExecuteWorkspaceShortcutCommand(command As VelratoWorkspaceCommandDefinition) As Boolean
        If command Is Nothing OrElse command.SourceItem Is Nothing Then Return False
        ' For the report studio the command's Enabled flag is not consulted; every other command
        ' must be enabled and permitted.
        If String.Equals(command.SourceItem.Name, "BarReportStudio", StringComparison.OrdinalIgnoreCase) Then
            Return ReportStudioCommandAvailable()
        End If

        Return command.Enabled AndAlso WorkspaceShortcutCommandPermitted(WorkspaceCommandName(command))
    End Function

    Friend Sub ExecuteWorkspaceHomeCommandDirect(command As VelratoWorkspaceCommandDefinition)
        If Not UseSilaWorkspace OrElse Not CanExecuteWorkspaceShortcutCommand(command) Then Return

        EnsureWorkspaceHomeTab()
        If _workspaceHomeForm Is Nothing OrElse _workspaceHomeForm.IsDisposed Then Return

        ' Records the open and active forms before the command runs, so forms it creates can be
        ' found by difference afterwards.
        Dim beforeForms = New HashSet(Of Form)(My.Application.OpenForms.Cast(Of Form)())
        Dim beforeActive = Form.ActiveForm
        ' Also arms the timer-based adoption as a fallback for forms that appear after this method
        ' returns.
        _workspacePendingCommandRoot = _workspaceHomeForm
        _workspacePendingCommandForms = beforeForms
        _workspacePendingCommandUntil = DateTime.UtcNow.AddSeconds(4)
        EnsureWorkspaceMdiAdoptionTimer()

        SetWorkspaceCurrentRoute(command.Route)
        WorkspaceModuleHub_CommandRequested(_workspaceHomeForm, command)

        Dim newCandidates = My.Application.OpenForms.Cast(Of Form)().
                            Where(Function(frm) Not beforeForms.Contains(frm)).
                            ToList()

        ' If no new form was created, the command may have reused an existing form; a changed
        ' active form that qualifies is adopted instead.
        If newCandidates.Count = 0 Then
            Dim activeCreated = Form.ActiveForm
            If Not ReferenceEquals(activeCreated, beforeActive) AndAlso
               IsWorkspaceHomeFloatingCandidate(activeCreated) Then
                newCandidates.Add(activeCreated)
            End If
        End If

        Dim adoptedAny = False
        For Each frm In newCandidates
            If IsWorkspaceHomeFloatingCandidate(frm) Then
                AttachWorkspaceFloatingForm(frm, _workspaceHomeForm)
                adoptedAny = True
                RegisterWorkspaceRoute(frm, command.Route)
                If Not frm.Visible Then frm.Show(_workspaceHomeForm)
                frm.BringToFront()
                frm.Activate()
            End If
        Next

        ' Once something is adopted the timer's work is done, so the pending window is closed at
        ' once.
        If adoptedAny Then
            If _workspaceMdiAdoptionTimer IsNot Nothing Then _workspaceMdiAdoptionTimer.Stop()
            ClearWorkspaceCommandAdoption()
        End If

        ' Makes the home form the active root, hiding floating forms that belong to other roots.
        SynchronizeWorkspaceFloatingForms(_workspaceHomeForm)
    End Sub

    Private Function IsWorkspaceHomeFloatingCandidate(candidate As Form) As Boolean
        ' Excludes the main form, the home form, disposed, modal and MDI child forms, and forms
        ' already mapped to a root.
        If candidate Is Nothing OrElse ReferenceEquals(candidate, Me) OrElse
           ReferenceEquals(candidate, _workspaceHomeForm) OrElse
           candidate.IsDisposed OrElse candidate.Modal OrElse
           ReferenceEquals(candidate.MdiParent, Me) OrElse
           _workspaceFormRoots.ContainsKey(candidate) Then
            Return False
        End If

        Return True
    End Function

    Friend Sub OpenWorkspaceHospitalPatient(ownerForm As Form, sickNo As Long)
        ' Non-positive numbers are ignored. Otherwise the tab title joins the caption and the
        ' number, for example "<caption> - 1057".
        If sickNo <= 0 Then Exit Sub

        Dim frm As New FrmSick() With {.SelectedSickNo = sickNo}
        frm.PrepareWorkspacePatient(sickNo)
        OpenFormInMainTab(frm, BarHospitalSick.Caption & " - " & sickNo.ToString(), ownerForm, Nothing)
    End Sub

    Private Sub WorkspaceMdiAdoptionTimer_Tick(sender As Object, e As EventArgs)
        ' If workspace mode was switched off while the timer ran, the adoption is abandoned.
        If Not UseSilaWorkspace Then
            If _workspaceMdiAdoptionTimer IsNot Nothing Then _workspaceMdiAdoptionTimer.Stop()
            ClearWorkspaceCommandAdoption()
            Exit Sub
        End If

        Dim adoptedAny = False

        ' Iterates a copy, because attaching can change the open forms collection.
        For Each frm In My.Application.OpenForms.Cast(Of Form)().ToArray()
            If ReferenceEquals(frm, Me) OrElse frm.IsDisposed OrElse frm.Modal OrElse
               ReferenceEquals(frm.MdiParent, Me) Then
                Continue For
            End If

            ' A form owned by a mapped form follows that owner's root. Only unowned candidates
            ' created after the snapshot fall back to the pending root, and only inside the
            ' window.
            Dim rootForm = ResolveWorkspaceRoot(frm.Owner)
            If rootForm Is Nothing AndAlso
               _workspacePendingCommandRoot IsNot Nothing AndAlso
               DateTime.UtcNow <= _workspacePendingCommandUntil AndAlso
               (_workspacePendingCommandForms Is Nothing OrElse Not _workspacePendingCommandForms.Contains(frm)) Then
                rootForm = _workspacePendingCommandRoot
            End If

            If rootForm Is Nothing Then Continue For

            Dim currentRoot As Form = Nothing
            ' Attaches forms that are not yet mapped, and moves forms mapped to a different root.
            If Not _workspaceFormRoots.TryGetValue(frm, currentRoot) OrElse
               Not ReferenceEquals(currentRoot, rootForm) Then
                AttachWorkspaceFloatingForm(frm, rootForm)
                adoptedAny = True
            End If
        Next

        ' Stops after the first adoption, when nothing is pending, or when the window has expired.
        ' With a 90 ms interval and a 4 s window that is at most about 44 ticks.
        If adoptedAny OrElse _workspacePendingCommandRoot Is Nothing OrElse
           DateTime.UtcNow > _workspacePendingCommandUntil Then
            If _workspaceMdiAdoptionTimer IsNot Nothing Then _workspaceMdiAdoptionTimer.Stop()
            ClearWorkspaceCommandAdoption()
        End If
    End Sub

    Private Sub ClearWorkspaceCommandAdoption()
        _workspacePendingCommandRoot = Nothing
        _workspacePendingCommandForms = Nothing
        ' MinValue makes every later time check against the window fail, closing it.
        _workspacePendingCommandUntil = DateTime.MinValue
    End Sub

    Private Sub StopWorkspaceCommandAdoption()
        If _workspaceMdiAdoptionTimer IsNot Nothing Then _workspaceMdiAdoptionTimer.Stop()
        ClearWorkspaceCommandAdoption()
    End Sub

    Friend Sub CancelWorkspacePendingOperations()
        ' Stops adoption first, so no form is attached to a root while loads are being cancelled.
        StopWorkspaceCommandAdoption()
        SilaWorkspaceActiveLoadScheduler.CancelAll()
        SilaWorkspacePerformanceTrace.StopUiMonitoring()

        ' Iterates a copy, so a module that changes the module set while cancelling does not break
        ' the loop.
        For Each frm In _workspaceModuleForms.ToArray()
            Dim lifecycle = TryCast(frm, ISilaWorkspaceModuleLifecycle)
            If lifecycle IsNot Nothing Then
                lifecycle.CancelPendingLoads()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks up the Owner chain, starting with the form itself, and returns the root of the first
    ''' mapped form. Root forms that are not keys in the map resolve to Nothing.
    ''' </summary>
    Private Function ResolveWorkspaceRoot(ownerForm As Form) As Form
        Dim frm = ownerForm
        While frm IsNot Nothing
            Dim rootForm As Form = Nothing
            If _workspaceFormRoots.TryGetValue(frm, rootForm) Then
                Return rootForm
            End If
            frm = frm.Owner
        End While

        Return Nothing
    End Function

    Private Function WorkspaceFormBelongsToOwner(openForm As Form, ownerForm As Form) As Boolean
        ' With no owner to filter by, every form matches.
        If ownerForm Is Nothing Then Return True
        If openForm Is Nothing Then Return False
        If ReferenceEquals(openForm.Owner, ownerForm) Then Return True

        Dim ownerRoot = ResolveWorkspaceRoot(ownerForm)
        Dim formRoot = ResolveWorkspaceRoot(openForm)

        ' Two forms that both resolve to no root are not treated as related.
        Return ownerRoot IsNot Nothing AndAlso ReferenceEquals(formRoot, ownerRoot)
    End Function

    Private Function FindWorkspaceTabPage(mdiChild As Form) As XtraMdiTabPage
        If mdiChild Is Nothing OrElse XtraTabbedMdiManager1 Is Nothing Then Return Nothing

        ' A linear scan by reference; it returns Nothing when the form has no tab.
        For index = 0 To XtraTabbedMdiManager1.Pages.Count - 1
            Dim page = XtraTabbedMdiManager1.Pages(index)
            If page IsNot Nothing AndAlso ReferenceEquals(page.MdiChild, mdiChild) Then
                Return page
            End If
        Next

        Return Nothing
    End Function

    Private Sub ApplyWorkspaceTabPresentation(frm As Form, rootForm As Form)
        If frm Is Nothing OrElse XtraTabbedMdiManager1 Is Nothing Then Exit Sub
        Dim page = FindWorkspaceTabPage(frm)
        If page Is Nothing Then Exit Sub
        page.Text = frm.Text
        page.ShowCloseButton = DevExpress.Utils.DefaultBoolean.True
        ' Long captions are capped at 220 pixels of tab width, and the tooltip carries the full
        ' text.
        page.MaxTabPageWidth = 220
        page.Tooltip = frm.Text

        ' Reads the cached image before GetWorkspaceTabImage may replace it, so the replaced image
        ' can be disposed after the page switches.
        Dim previousTabImage As Image = Nothing
        _workspaceTabImages.TryGetValue(frm, previousTabImage)

        Dim tabImage = GetWorkspaceTabImage(frm, rootForm)
        If tabImage IsNot Nothing Then
            page.Image = tabImage
        End If

        ' A cache hit returns the same instance, which is kept; only an image that was replaced is
        ' disposed.
        If previousTabImage IsNot Nothing AndAlso Not ReferenceEquals(previousTabImage, tabImage) Then
            previousTabImage.Dispose()
        End If
    End Sub

    Private Sub WorkspaceTabs_PageAdded(sender As Object, e As MdiTabPageEventArgs) Handles XtraTabbedMdiManager1.PageAdded
        If Not UseSilaWorkspace OrElse e.Page Is Nothing OrElse e.Page.MdiChild Is Nothing Then Exit Sub

        Dim frm = e.Page.MdiChild
        ' The home tab has its own presentation.
        If ReferenceEquals(frm, _workspaceHomeForm) Then
            ApplyWorkspaceHomeTabPresentation()
            Exit Sub
        End If

        ' Forms with no resolvable root use themselves as the root when the tab image is chosen.
        ApplyWorkspaceTabPresentation(frm, If(ResolveWorkspaceRoot(frm), frm))
    End Sub

    Private Sub WorkspaceTabOwner_Disposed(sender As Object, e As EventArgs)
        Dim frm = TryCast(sender, Form)
        If frm Is Nothing Then Exit Sub

        ' Unsubscribes and drops both cache entries before disposing, so the disposed image cannot
        ' be returned from the cache again.
        RemoveHandler frm.Disposed, AddressOf WorkspaceTabOwner_Disposed
        Dim tabImage As Image = Nothing
        If _workspaceTabImages.TryGetValue(frm, tabImage) Then
            _workspaceTabImages.Remove(frm)
            _workspaceTabImageSources.Remove(frm)
            tabImage.Dispose()
        End If
    End Sub

    Private Sub WorkspaceTabImages_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' When the main form is disposed, every cached tab image is released and its handler
        ' removed, since per-form disposal may never run.
        For Each pair In _workspaceTabImages
            RemoveHandler pair.Key.Disposed, AddressOf WorkspaceTabOwner_Disposed
            pair.Value.Dispose()
        Next

        _workspaceTabImages.Clear()
        _workspaceTabImageSources.Clear()
    End Sub

    Private Sub SelectWorkspaceTabPage(frm As Form)
        If frm Is Nothing OrElse frm.IsDisposed OrElse XtraTabbedMdiManager1 Is Nothing Then Exit Sub
        ' Tabbed MDI children are kept maximized before their page is selected.
        If ReferenceEquals(frm.MdiParent, Me) AndAlso Not frm.WindowState = FormWindowState.Maximized Then
            frm.WindowState = FormWindowState.Maximized
        End If
        Dim page = FindWorkspaceTabPage(frm)
        ' Assigns the selection only when it differs, which avoids redundant page-change work.
        If page IsNot Nothing AndAlso Not ReferenceEquals(XtraTabbedMdiManager1.SelectedPage, page) Then
            XtraTabbedMdiManager1.SelectedPage = page
        End If
    End Sub

    Private Sub ActivateWorkspaceModuleView(frm As Form)
        If frm Is Nothing OrElse frm.IsDisposed Then Exit Sub
        ' The lifecycle interface takes precedence; the older activation interface is used only
        ' when the lifecycle interface is absent.
        Dim lifecycleModule = TryCast(frm, ISilaWorkspaceModuleLifecycle)
        If lifecycleModule IsNot Nothing Then
            lifecycleModule.Activate()
            Exit Sub
        End If

        Dim legacyModule = TryCast(frm, ISilaWorkspaceActivatableModule)
        If legacyModule IsNot Nothing Then legacyModule.ActivateWorkspaceView()
    End Sub

    Private Shared Sub DeactivateWorkspaceModuleView(frm As Form)
        If frm Is Nothing OrElse frm.IsDisposed Then Exit Sub
        Dim lifecycleModule = TryCast(frm, ISilaWorkspaceModuleLifecycle)
        ' Forms that only implement the older interface have no deactivate step.
        If lifecycleModule Is Nothing Then Exit Sub
        lifecycleModule.Deactivate()
    End Sub

    Private Function GetWorkspaceTabImage(frm As Form, rootForm As Form) As Image
        Dim resolvedRoot = rootForm
        Dim definition = GetWorkspaceModuleDefinition(resolvedRoot)
        ' Falls back to the registered module whose root form is this form when the form does not
        ' expose a definition itself.
        If definition Is Nothing AndAlso resolvedRoot IsNot Nothing Then
            definition = WorkspaceModules.Values.FirstOrDefault(Function(item) ReferenceEquals(item.RootForm, resolvedRoot))
        End If
        If frm Is Nothing OrElse frm.IsDisposed Then Return Nothing

        ' Source order: module tile image, form icon image, form Icon, root Icon, then the main
        ' form's icon image or the bundled resource.
        Dim sourceImage As Object = If(definition Is Nothing, Nothing, definition.TileImage)
        If sourceImage Is Nothing Then sourceImage = TryCast(frm, DevExpress.XtraEditors.XtraForm)?.IconOptions.Image
        If sourceImage Is Nothing Then sourceImage = frm.Icon
        If sourceImage Is Nothing AndAlso resolvedRoot IsNot Nothing Then sourceImage = resolvedRoot.Icon
        If sourceImage Is Nothing Then sourceImage = If(IconOptions.Image, My.Resources.OS_png)

        Dim cachedSourceImage As Object = Nothing
        Dim cachedImage As Image = Nothing
        ' The cache is keyed by the source reference, so an unchanged source reuses the 18x18 copy
        ' instead of resizing again.
        If _workspaceTabImageSources.TryGetValue(frm, cachedSourceImage) AndAlso
           ReferenceEquals(sourceImage, cachedSourceImage) AndAlso
           _workspaceTabImages.TryGetValue(frm, cachedImage) Then
            Return cachedImage
        End If

        Dim resizedImage As Image = If(TypeOf sourceImage Is Image,
                                       ResizeWorkspaceTabImage(DirectCast(sourceImage, Image)),
                                       ResizeWorkspaceTabIcon(TryCast(sourceImage, Icon)))
        If resizedImage Is Nothing Then Return Nothing

        ' The cache owns the resized image; the handler frees it when the form is disposed.
        _workspaceTabImages(frm) = resizedImage
        _workspaceTabImageSources(frm) = sourceImage
        RemoveHandler frm.Disposed, AddressOf WorkspaceTabOwner_Disposed
        AddHandler frm.Disposed, AddressOf WorkspaceTabOwner_Disposed

        Return resizedImage
    End Function

    Private Shared Function GetWorkspaceModuleDefinition(rootForm As Form) As VelratoWorkspaceModuleDefinition
        Dim moduleRoot = TryCast(rootForm, ISilaWorkspaceModuleRoot)
        If moduleRoot IsNot Nothing Then Return moduleRoot.ModuleDefinition

        Return Nothing
    End Function

    Private Shared Function ResizeWorkspaceTabImage(source As Image) As Image
        If source Is Nothing Then Return Nothing
        ' Scales to a fixed 18 by 18 pixels, whatever the source size or aspect ratio.
        Return New Bitmap(source, New Size(18, 18))
    End Function

    Private Shared Function ResizeWorkspaceTabIcon(source As Icon) As Image
        If source Is Nothing Then Return Nothing
        ' The intermediate bitmap is disposed once the resized copy has been drawn from it.
        Using iconBitmap As Bitmap = source.ToBitmap()
            Return ResizeWorkspaceTabImage(iconBitmap)
        End Using
    End Function

    Private Sub WorkspaceTopLevelForm_FormClosing(sender As Object, e As FormClosingEventArgs)
        Dim ownerForm = TryCast(sender, Form)
        If ownerForm Is Nothing Then Exit Sub

        ' Closing a root first closes each floating form attached to it.
        Dim attachedForms = _workspaceFormRoots.Where(Function(pair) ReferenceEquals(pair.Value, ownerForm)).Select(Function(pair) pair.Key).ToArray()
        For Each frm In attachedForms
            If frm Is Nothing OrElse frm.IsDisposed Then Continue For
            frm.Close()
            ' A form that survives Close refused to close, so the root's close is cancelled. Forms
            ' closed before it stay closed.
            If Not frm.IsDisposed Then
                e.Cancel = True
                Exit Sub
            End If
        Next
    End Sub

End Class
