' Moves the main ribbon form between its signed-in and signed-out states, and holds the branding,
' startup and shell-mode helpers that support those moves. ApplyAuthenticatedShell turns off
' runtime services, rebuilds the ribbon, panels and session state inside a shell transition, and
' then starts idle logout and either workspace preparation or classic-mode monitoring.
' PrepareForReauthentication undoes this: it closes admin forms, stops services, clears session
' flags and caches, and returns to the pre-login shell. Deferred startup work runs after a delay
' and is dropped if the session cache key changes first. The classic panel visibility can be
' captured and later restored.
Imports System.IO
Imports System.Threading
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars.Alerter

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Resolves nothing itself: the caller passes the shell mode. Runtime services are switched off
    ''' at the start, and this method never turns them back on.
    ''' </summary>
    Public Sub ApplyAuthenticatedShell(ByVal mode As SilaMainShellMode)
        If IsDisposed Then Return
        SetRuntimeUserServicesEnabled(False)
        ' The transition object is disposed at End Using, so every visibility change happens
        ' inside one transition. Idle-logout and workspace work start only after it ends.
        Using BeginMainShellTransition()
            RestoreWorkspaceMainTitleBar()
            Ribbon = RibbonControl1
            RibbonVisibility = DevExpress.XtraBars.Ribbon.RibbonVisibility.Visible
            RibbonControl1.Visible = True
            RibbonControl1.Enabled = True
            RibbonStatusBar1.Visible = True
            SidePanelFill.Visible = True
            SidePanelLeft.Visible = False
            SidePanel1.Visible = True
            SidePanel2.Visible = False
            PictureEditLogo.Visible = True
            LblSysCompanyName.Visible = True
            pnlNewShell.Visible = False
            ConfigureProductBranding()
            InitializeAuthenticatedSessionState(mode)
            ' Must follow InitializeAuthenticatedSessionState, because PrepareAuthenticatedRibbon
            ' sets UseSilaWorkspace during that call.
            _shellDisplayState = If(UseSilaWorkspace, SilaMainShellDisplayState.Workspace, SilaMainShellDisplayState.Classic)
            ' Reached only if nothing above threw. PrepareForReauthentication clears this flag
            ' again.
            AtomicSessionPrepared = True
        End Using
        StartIdleLogoutWatch()
        If UseSilaWorkspace Then
            EnsureWorkspaceSessionPrepared()
        Else
            ' In classic mode, scheduled workspace loads are cancelled, and UI performance tracing
            ' follows the performance-trace option.
            SilaWorkspaceActiveLoadScheduler.CancelAll()
            If VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then
                SilaWorkspacePerformanceTrace.StartUiMonitoring(Me)
            Else
                SilaWorkspacePerformanceTrace.StopUiMonitoring()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves the shell mode again on every call, so a settings change between sessions takes
    ''' effect.
    ''' </summary>
    Friend Sub PrepareForAtomicDisplay()
        ApplyAuthenticatedShell(VelratoMainShellModeResolver.Resolve())
    End Sub

    Friend Sub ReloadAuthenticatedSession()
        ApplyAuthenticatedShell(VelratoMainShellModeResolver.Resolve())
    End Sub

    ''' <summary>
    ''' Order matters. Notices, idle timer, admin forms, runtime services and pending workspace
    ''' operations are stopped before the session flags and caches are cleared. The pre-login shell
    ''' is built last, once nothing from the old session is still running.
    ''' </summary>
    Public Sub PrepareForReauthentication()
        HideClosedDocumentNotice()
        DiscardIdleInvoicePreparation()
        CancelWorkspaceLoginPresentation()
        IdleLogoutTimer.Enabled = False
        CloseWhatsAppAdministrationSurfaces()
        SetRuntimeUserServicesEnabled(False)
        CancelWorkspacePendingOperations()
        AuthenticatedSessionInitialized = False
        AtomicSessionPrepared = False
        ' Clearing this lets RunDeferredUserStartupServices, which returns early while it is True,
        ' run again for the next user.
        DeferredUserServicesStarted = False
        FixedAssetAutoDepreciationChecked = False
        ShiftExitPromptHandled = False
        VelratoSessionContext.Clear()
        VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
        SilaBranchSession.Reset()
        InvalidateWorkspaceShortcutSession()
        RestoreWorkspaceLiteRibbonProjection(True)
        RestoreWorkspaceRibbonState()
        _workspaceCatalogSessionKey = String.Empty
        _workspaceCatalogBuildStamp = Nothing
        _privatePresentationFingerprint = Nothing
        _workspaceLiteActiveModuleKey = String.Empty
        VelratoWorkspaceReferenceCache.Invalidate()
        VelratoReadOnlyDataLoader.ClearSessionCache()
        PreparePreLoginShell()
    End Sub

    Friend Sub PrepareForUserSwitch()
        PrepareForReauthentication()
    End Sub

    ''' <summary>
    ''' Open forms are copied into a list first, because closing a form while looping over OpenForms
    ''' changes that collection during enumeration. An exception from one surface stops the closing
    ''' of the rest.
    ''' </summary>
    Private Sub CloseWhatsAppAdministrationSurfaces()
        Dim openAdminSurfaces As New List(Of Form)
        For Each openForm As Form In My.Application.OpenForms
            If TypeOf openForm Is FrmWhatsAppCenter Then openAdminSurfaces.Add(openForm)
        Next
        For Each openSurface In openAdminSurfaces
            CloseWhatsAppAdministrationSurface(openSurface)
        Next
    End Sub

    ''' <summary>
    ''' Hide, Close and Dispose are each tried on their own, and the first failure is kept. An
    ''' exception is raised only if the form is still not disposed at the end. For example, if Close
    ''' throws but Dispose succeeds, nothing is raised.
    ''' </summary>
    Private Shared Sub CloseWhatsAppAdministrationSurface(ByVal openSurface As Form)
        If openSurface Is Nothing OrElse openSurface.IsDisposed Then Return
        Dim closeException As Exception = Nothing
        Try
            openSurface.Hide()
        Catch failure As Exception
            closeException = failure
        End Try
        Try
            openSurface.Close()
        Catch failure As Exception
            If closeException Is Nothing Then closeException = failure
        End Try
        If Not openSurface.IsDisposed Then
            Try
                openSurface.Dispose()
            Catch failure As Exception
                If closeException Is Nothing Then closeException = failure
            End Try
        End If
        If Not openSurface.IsDisposed Then
            Throw New InvalidOperationException("WA_WHATSAPP_ADMIN_SURFACE_CLOSE_FAILED", closeException)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the cache under the lock, loads outside it, and stores under it again. A Nothing
    ''' result is stored as well, so later calls return it without calling load again.
    ''' </summary>
    Private Shared Function BrandImage(ByVal name As String, ByVal load As Func(Of Drawing.Image), ByVal fitToScreen As Boolean) As Drawing.Image
        SyncLock BrandImages
            Dim image As Drawing.Image = Nothing
            If BrandImages.TryGetValue(name, image) Then Return image
        End SyncLock
        Dim loaded = load()
        If fitToScreen AndAlso loaded IsNot Nothing Then
            Try
                Dim screenBounds = Screen.PrimaryScreen.Bounds
                ' Example: a 3840x2160 image on a 1920x1080 screen gives scale = min(1, min(0.5,
                ' 0.5)) = 0.5, so a 1920x1080 copy is drawn and the original is disposed. A
                ' 2000x1000 image gives min(0.96, 1.08) = 0.96, which is at least 0.95, so the
                ' image is kept as loaded.
                Dim scale = Math.Min(1.0, Math.Min(screenBounds.Width / CDbl(loaded.Width), screenBounds.Height / CDbl(loaded.Height)))
                If scale < 0.95 Then
                    Dim fitted As New Drawing.Bitmap(Math.Max(1, CInt(loaded.Width * scale)), Math.Max(1, CInt(loaded.Height * scale)))
                    Using graphics = Drawing.Graphics.FromImage(fitted)
                        graphics.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                        graphics.DrawImage(loaded, 0, 0, fitted.Width, fitted.Height)
                    End Using
                    loaded.Dispose()
                    loaded = fitted
                End If
            Catch
            End Try
        End If
        SyncLock BrandImages
            BrandImages(name) = loaded
        End SyncLock
        Return loaded
    End Function

    ''' <summary>
    ''' When SystemTypeName matches neither name, the images and help-item visibility stay as they
    ''' were. The logo is still shown, the title set and the ribbon enabled.
    ''' </summary>
    Private Sub ConfigureProductBranding()
        If String.Equals(SystemTypeName, VelratoName, StringComparison.OrdinalIgnoreCase) Then
            PictureSideLogo.Image = BrandImage("Sila_Logo_Side", Function() My.Resources.Velrato_Logo_Side, False)
            PictureEditLogo.Image = BrandImage("Sila_BG", Function() My.Resources.Velrato_BG, True)
            PictureBoxQR.Image = BrandImage("Sila_WhatsApp_QRCode", Function() My.Resources.Velrato_WhatsApp_QRCode, False)
            BarHelp.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        ElseIf String.Equals(SystemTypeName, PelvatixName, StringComparison.OrdinalIgnoreCase) Then
            PictureSideLogo.Image = BrandImage("Pelvatix_logo_side", Function() My.Resources.Pelvatix_logo_side, False)
            PictureEditLogo.Image = BrandImage("Pelvatix_BG", Function() My.Resources.Pelvatix_BG, True)
            PictureBoxQR.Image = BrandImage("Pelvatix_WhatsApp_QRCode", Function() My.Resources.Pelvatix_WhatsApp_QRCode, False)
            BarHelp.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If

        PictureEditLogo.Visible = True
        Text = SystemTypeText2
        RibbonControl1.Enabled = True
    End Sub

    Private Sub ApplyClassicBrandingVisibility()
        ApplyOriginalClassicBrandingState()
    End Sub

    ''' <summary>
    ''' SidePanel1 is shown only when the settings row has a non-null barcode reader image path
    ''' column and the file exists under the startup rsc folder.
    ''' </summary>
    Private Sub ApplyOriginalClassicBrandingState()
        SidePanelFill.Visible = True
        SidePanel2.Visible = False
        PictureEditLogo.Visible = True
        PictureBoxQR.Visible = True
        PictureSideLogo.Visible = True
        LblSysCompanyName.Visible = False
        Dim ImagePath As String = String.Empty
        If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("BarcodeReaderImagePath") AndAlso Not IsDBNull(ProgDr("BarcodeReaderImagePath")) Then
            ImagePath = Path.Combine(Application.StartupPath, "rsc", Convert.ToString(ProgDr("BarcodeReaderImagePath")))
        End If
        SidePanel1.Visible = Not String.IsNullOrWhiteSpace(ImagePath) AndAlso File.Exists(ImagePath)
    End Sub

    Private _fileLogo As Drawing.Image

    ''' <summary>
    ''' Shows a copy of the logo file, so the file is not kept locked, and disposes the copy shown
    ''' before it. Brand images are shared and are never disposed here.
    ''' </summary>
    Private Sub ShowLogoFromFile(ByVal imagePath As String)
        ' The bitmap copy no longer depends on the file, so disposing the loaded image at End
        ' Using releases the file.
        Using fileLogo = Image.FromFile(imagePath)
            PictureEditLogo.Image = New Drawing.Bitmap(fileLogo)
        End Using
        ' The new image is assigned to the control before the old copy is disposed, so the control
        ' never holds a disposed image.
        If _fileLogo IsNot Nothing Then _fileLogo.Dispose()
        _fileLogo = PictureEditLogo.Image
    End Sub

    ''' <summary>
    ''' Needs ProgDr loaded. It also needs UserDr, unless User converts to 0. When no mode is
    ''' passed, it is resolved here.
    ''' </summary>
    Private Sub InitializeAuthenticatedSessionState(Optional ByVal resolvedMode As SilaMainShellMode? = Nothing)
        If IsNothing(ProgDr) Then Throw New InvalidOperationException("Program settings are not loaded.")
        If IsNothing(UserDr) AndAlso OBJ.ToDec(User, Nothing) <> 0 Then Throw New InvalidOperationException("User settings are not loaded.")

        PrepareAuthenticatedRibbon(If(resolvedMode, VelratoMainShellModeResolver.Resolve()))

        ' Quick Query
        BarQuery.Visibility = If(OBJ.ToDec(User, Nothing) = 0, DevExpress.XtraBars.BarItemVisibility.Always, BarQuery.Visibility)
        ' UserName Caption
        TxtUserName.Caption = UserCaption
        TxtProgVersion.Caption = TelvaBexVersion
        RefreshBranchStatus()
        ''Server
        TxtServerName.Caption = ServerName
        ''DB
        TxtDataBaseName.Caption = DataBaseName
        LblSysCompanyName.Text = SysCompanyName
        BarSysCompanyName.Caption = SysCompanyName
        'logo
        Dim ImagePath As String = Application.StartupPath & "\rsc\" & Convert.ToString(ProgDr("BarcodeReaderImagePath"))
        If File.Exists(ImagePath) Then
            ShowLogoFromFile(ImagePath)
        End If
        ApplyMainShellMode()
        Skip_Event = True
        DisplayClosedDocumentNotice()
        ' Set only after the closed-document notice has been shown. The workspace utilities and
        ' the database notice follow.
        AuthenticatedSessionInitialized = True
        If UseSilaWorkspace Then BindWorkspaceHomeUtilities()
        ShowNewerDatabaseNotice()
    End Sub

    ''' <summary>
    ''' The alert control is created once and reused, so its click handler is attached only once.
    ''' AutoFormDelay 15000 closes each alert after 15 seconds. An empty notice shows nothing.
    ''' </summary>
    Private Sub ShowNewerDatabaseNotice()
        Dim Notice = VelratoStartupDatabaseVersionPolicy.ConsumeNotice()
        If Notice <> "" Then
            If _newerDatabaseAlert Is Nothing Then
                _newerDatabaseAlert = New AlertControl With {.AutoFormDelay = 15000}
                AddHandler _newerDatabaseAlert.AlertClick, AddressOf NewerDatabaseAlertClicked
            End If
            _newerDatabaseAlert.Show(Me, "تحديث البرنامج", Notice)
        End If
    End Sub

    ''' <summary>
    ''' Closes the clicked alert and then runs the update item's click handler directly, passing
    ''' Nothing as the event args.
    ''' </summary>
    Private Sub NewerDatabaseAlertClicked(sender As Object, e As DevExpress.XtraBars.Alerter.AlertClickEventArgs)
        e.AlertForm.Close()
        BarUpdate_ItemClick(BarUpdate, Nothing)
    End Sub

    ''' <summary>
    ''' The Finally block always ends the presentation and ribbon updates opened here, even when a
    ''' step throws. The workspace is used only when the mode is Workspace and the system type
    ''' equals VelratoName.
    ''' </summary>
    Private Sub PrepareAuthenticatedRibbon(ByVal mode As SilaMainShellMode)
        _preparingAuthenticatedPresentation = True
        RibbonControl1.Manager.BeginUpdate()
        workspaceHome.BeginPresentationUpdate()
        Try
            RestoreWorkspaceLiteRibbonProjection(True)
            RestoreWorkspaceRibbonState()
            UseSilaWorkspace = mode = SilaMainShellMode.Workspace AndAlso _
                               String.Equals(SystemTypeName, VelratoName, StringComparison.OrdinalIgnoreCase)
            LoadUserTheme()
            InitializeCrmNavigation()
            SetUserRole(User)
            ApplyFixedAssetLicenseGate()
            ' Parity with the classic Invoice entry items.
            BarFatoraHajez.Enabled = BarFatoraPay.Enabled
            ' Captured after roles and the license gate are applied, so the projection reflects
            ' this user's permissions.
            If UseSilaWorkspace Then CaptureWorkspaceLiteRibbonProjection()
            _workspaceCatalogSessionKey = String.Empty
            _workspaceCatalogBuildStamp = Nothing
            _privatePresentationFingerprint = Nothing
        Finally
            _preparingAuthenticatedPresentation = False
            workspaceHome.EndPresentationUpdate()
            RibbonControl1.Manager.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Handles both switching on and switching off. The cancellation handler is always removed
    ''' first and re-added only when enabling in workspace mode, so repeated calls never attach it
    ''' twice.
    ''' </summary>
    Friend Sub SetRuntimeUserServicesEnabled(ByVal enabled As Boolean)
        If enabled Then
            BindCompanyLink()
        End If
        RemoveHandler VelratoReadOnlyDataLoader.BackgroundCancellationCompleted, AddressOf WorkspaceReadCancellationCompleted
        If enabled AndAlso UseSilaWorkspace Then
            AddHandler VelratoReadOnlyDataLoader.BackgroundCancellationCompleted, AddressOf WorkspaceReadCancellationCompleted
        End If
        ' Bumped on every call. The old cancellation object is detached, then cancelled on a
        ' thread-pool thread rather than on the UI thread.
        _sessionPollVersion += 1
        Dim oldSessionPollCancellation = _sessionPollCancellation
        _sessionPollCancellation = Nothing
        If oldSessionPollCancellation IsNot Nothing Then
            ThreadPool.QueueUserWorkItem(
                Sub(state)
                    oldSessionPollCancellation.Cancel()
                End Sub)
        End If
        LogoutTimer.Interval = 5000
        _sessionPollStartUtc = DateTime.UtcNow
        Dim DeskSlimmingAppliance = False
        Try
            ' If the appliance check throws, it counts as off.
            If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then DeskSlimmingAppliance = VelratoServiceJobClient.DeskSlimmingCachedOn(OBJ.SQLconn.ConnectionString)
        Catch
        End Try
        ' With the cloud runtime online or desk slimming on, the worker idle delay is 30 seconds;
        ' otherwise it is Nothing.
        SilaWhatsAppWorkerLifecycle.DefaultMaxIdleDelay = If(SilaCloudRuntime.IsOnline OrElse DeskSlimmingAppliance, TimeSpan.FromSeconds(30), New TimeSpan?())
        SilaWhatsAppQueueRepository.EnqueueCommitted = AddressOf SilaWhatsAppWorkerLifecycle.WakeAll
        LogoutTimer.Enabled = enabled
        ' These three timers are switched off whatever the value of enabled.
        CheckUpdateTimer.Enabled = False
        CheackConnectionTimer.Enabled = False
        CheckSessionTimer.Enabled = False
        AutoBackUpTimer.Enabled = enabled
        ' The alerts are read every 5 minutes (300000 ms), the ad and the permission update are
        ' checked every half hour.
        WarningTimer.Interval = 300000
        Timer_CheckAd.Interval = 1800000
        Timer_CheckPermissionUpdate.Interval = 1800000
        WarningTimer.Enabled = enabled
        Timer_CheckAd.Enabled = enabled
        Timer_CheckPermissionUpdate.Enabled = enabled
        If Not enabled AndAlso SystemAlertsRefreshTimer IsNot Nothing Then SystemAlertsRefreshTimer.Stop()
        If Not enabled Then
            ' A lost company link selects the async stop, which is not awaited here.
            If SilaCompanyLinkState.IsLost Then
                VelratoWhatsAppApplicationWorkerHost.StopForLostLinkAsync()
            Else
                VelratoWhatsAppApplicationWorkerHost.Stop()
            End If
        End If
        If Not enabled Then
            StopReligiousRuntime()
            StopReminderRuntime()
        End If

    End Sub

    ''' <summary>Performs inexpensive user-security checks needed before an interactive session opens forms.</summary>
    Friend Sub PrepareCriticalUserServicesBeforeDisplay()
        Try
            SilaShiftService.EnsureShiftSchema()
            SilaShiftService.RefreshCurrentUserSecurity()
        Catch ex As Exception
            Trace.WriteLine("Critical shift startup failed: " & ex.ToString())
        End Try
    End Sub

    ''' <summary>Runs low-priority user services after the authenticated shell is responsive.</summary>
    Friend Sub RunDeferredUserStartupServices()
        ' The start time is recorded even when the early return below is taken.
        _authenticatedShellStartedUtc = DateTime.UtcNow
        ' Runs once per session. PrepareForReauthentication resets the guard.
        If DeferredUserServicesStarted OrElse IsDisposed Then Return
        DeferredUserServicesStarted = True
        Dim startupSessionKey = VelratoSessionContext.Current.CacheKey
        ' BeginInvoke queues the work after the current message. The delay continuation is
        ' scheduled on the UI synchronization context captured inside that callback.
        BeginInvoke(New Action(
            Sub()
                Task.Delay(TimeSpan.FromSeconds(VelratoWorkspacePerformanceOptions.DeferredStartupDelaySeconds)).ContinueWith(
                    Sub(scheduled)
                        ' Drops the work if the delay failed or was cancelled, the form is gone or
                        ' has no handle, or the session cache key changed during the delay, for
                        ' example after a user switch.
                        If scheduled.IsFaulted OrElse scheduled.IsCanceled OrElse IsDisposed OrElse Not String.Equals(VelratoSessionContext.Current.CacheKey, startupSessionKey, StringComparison.Ordinal) OrElse CType(IsHandleCreated, Boolean?) <> True Then Return
                        BeginInvoke(New Action(
                            Sub()
                                ' Checked again because the form or session can change between the
                                ' continuation and this queued call.
                                If IsDisposed OrElse Not String.Equals(VelratoSessionContext.Current.CacheKey, startupSessionKey, StringComparison.Ordinal) Then Return
                                ScheduleDeferredStartupWork()
                                If VelratoWorkspacePerformanceOptions.SidebarInitialResidencyPasses > 0 Then
                                    _sidebarLastResidencyFingerprint = ViewModuleFingerprint()
                                    ' The last argument lets the residency pass stop once the form
                                    ' is disposed or the session changes.
                                    Skip_Sidebar = SilaWorkspaceSidebarViewmodule.ApplyNavigationDrivenResidency( _
                                        workspaceHome, TelvaBexModule.OBJ.SQLconn.ConnectionString, _
                                        CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User)), False, True, _
                                        Function() Not Me.IsDisposed AndAlso String.Equals(VelratoSessionContext.Current.CacheKey, startupSessionKey, StringComparison.Ordinal))
                                End If
                                RunFixedAssetAutoDepreciationCheckOnce()
                            End Sub))
                    End Sub, TaskScheduler.FromCurrentSynchronizationContext())
            End Sub))
    End Sub

    ''' <summary>
    ''' Hiding the tray icon may throw, and that is ignored. The read-committed snapshot is tried
    ''' only for a non-empty connection while the cloud runtime is offline, and its failures are
    ''' ignored too.
    ''' </summary>
    Private Sub FrmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        VelratoStartupCoordinator.IsFinalExitRequested = True
        ReleaseTrayLease()
        Try
            ResidentTrayIcon.Visible = False
        Catch
        End Try
        If My.Settings.IsMainServer OrElse SilaResidentServiceHost.OnlineCompanyNeedsStop Then SilaResidentServiceHost.StopCompanyServices()
        VelratoWhatsAppApplicationWorkerHost.Stop()
        Try
            If OBJ.SQLconn IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(OBJ.SQLconn.ConnectionString) AndAlso Not SilaCloudRuntime.IsOnline Then SilaPostingLocks.TryEnableReadCommittedSnapshot(OBJ.SQLconn.ConnectionString)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Starts warm-ups without waiting for them. Only exceptions raised before the calls return are
    ''' swallowed.
    ''' </summary>
    Private Sub ScheduleDeferredStartupWork()
        Try
            VelratoInvoiceStartupCache.WarmUpMainInvoiceDataAsync(Threading.CancellationToken.None)
            VelratoInvoiceSidePanelPreferences.WarmFromDatabase(TelvaBexModule.OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(User, Nothing)))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' UseSilaWorkspace wins over UseNewMainShell, and a nonzero value means on. A missing row,
    ''' column or value, or any error, gives False.
    ''' </summary>
    Private Function ReadSilaWorkspaceSetting() As Boolean
        Try
            If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing Then Return False
            If ProgDr.Table.Columns.Contains("UseSilaWorkspace") AndAlso Not IsDBNull(ProgDr("UseSilaWorkspace")) Then
                Return OBJ.ToDec(ProgDr("UseSilaWorkspace"), Nothing) <> 0
            End If
            If ProgDr.Table.Columns.Contains("UseNewMainShell") AndAlso Not IsDBNull(ProgDr("UseNewMainShell")) Then
                Return OBJ.ToDec(ProgDr("UseNewMainShell"), Nothing) <> 0
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

    Public Sub RefreshMainShellModeFromSettings(Optional ByVal ApplyShell As Boolean = True)
        Dim newUseSilaWorkspace As Boolean = VelratoMainShellModeResolver.IsWorkspaceEnabled()
        ' While private shell documents are open, a mode change is postponed. The pending flag is
        ' set, only module security is reapplied, and UseSilaWorkspace keeps its old value.
        If ApplyShell AndAlso newUseSilaWorkspace <> UseSilaWorkspace AndAlso HasOpenPrivateShellDocuments() Then
            _privateShellRefreshPending = True
            ApplyNewModuleSecurity()
            Return
        End If
        _privateShellRefreshPending = False
        UseSilaWorkspace = newUseSilaWorkspace

        If ApplyShell Then
            Using BeginMainShellTransition()
                ApplyMainShellMode()
            End Using
            ' Left unchanged while the display state is None, so a pre-login shell is not marked
            ' as shown.
            If _shellDisplayState <> SilaMainShellDisplayState.None Then
                _shellDisplayState = If(UseSilaWorkspace, SilaMainShellDisplayState.Workspace, SilaMainShellDisplayState.Classic)
            End If
            If Not UseSilaWorkspace Then
                ApplyNewModuleSecurity()
            End If
        Else
            ApplyNewModuleSecurity()
        End If
    End Sub

    Private Function GetControlLocalVisible(ByVal control As Control) As Boolean
        If control Is Nothing Then Return False

        Try
            ' Calls the non-public Control.GetState with argument 2 through reflection. If the
            ' method is missing or the call throws, it falls back to Visible.
            Dim getStateMethod = GetType(Control).GetMethod("GetState", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If getStateMethod IsNot Nothing Then
                Return CBool(getStateMethod.Invoke(control, New Object() {2}))
            End If
        Catch
        End Try

        Return control.Visible
    End Function

    ''' <summary>
    ''' Each flag is read through GetControlLocalVisible. Setting ClassicMainShellStateCaptured
    ''' tells RestoreClassicMainShellState to use these values.
    ''' </summary>
    Private Sub CaptureClassicMainShellState()
        ClassicRibbonControlVisible = GetControlLocalVisible(RibbonControl1)
        ClassicRibbonStatusBarVisible = GetControlLocalVisible(RibbonStatusBar1)
        ClassicSidePanelLeftVisible = GetControlLocalVisible(SidePanelLeft)
        ClassicSidePanel2Visible = GetControlLocalVisible(SidePanel2)
        ClassicSidePanel1Visible = GetControlLocalVisible(SidePanel1)
        ClassicSidePanelFillVisible = GetControlLocalVisible(SidePanelFill)
        ClassicCompanyLabelVisible = GetControlLocalVisible(LblSysCompanyName)
        ClassicPictureEditLogoVisible = GetControlLocalVisible(PictureEditLogo)
        ClassicPictureBoxQRVisible = GetControlLocalVisible(PictureBoxQR)
        ClassicPictureSideLogoVisible = GetControlLocalVisible(PictureSideLogo)
        ClassicSidePanel4Visible = GetControlLocalVisible(SidePanel4)
        ClassicMainShellStateCaptured = True
    End Sub

    ''' <summary>
    ''' Without a capture, fixed defaults apply, or the control's current value stays. SidePanel2 is
    ''' always hidden.
    ''' </summary>
    Private Sub RestoreClassicMainShellState()
        RestoreWorkspaceMainTitleBar()
        Ribbon = RibbonControl1
        RibbonControl1.Visible = If(ClassicMainShellStateCaptured, ClassicRibbonControlVisible, True)
        RibbonStatusBar1.Visible = If(ClassicMainShellStateCaptured, ClassicRibbonStatusBarVisible, True)
        SidePanelLeft.Visible = If(ClassicMainShellStateCaptured, ClassicSidePanelLeftVisible, False)
        SidePanel2.Visible = False
        SidePanel1.Visible = If(ClassicMainShellStateCaptured, ClassicSidePanel1Visible, SidePanel1.Visible)
        SidePanelFill.Visible = If(ClassicMainShellStateCaptured, ClassicSidePanelFillVisible, True)
        LblSysCompanyName.Visible = If(ClassicMainShellStateCaptured, ClassicCompanyLabelVisible, LblSysCompanyName.Visible)
        PictureEditLogo.Visible = If(ClassicMainShellStateCaptured, ClassicPictureEditLogoVisible, True)
        PictureBoxQR.Visible = If(ClassicMainShellStateCaptured, ClassicPictureBoxQRVisible, True)
        PictureSideLogo.Visible = If(ClassicMainShellStateCaptured, ClassicPictureSideLogoVisible, False)
        SidePanel4.Visible = If(ClassicMainShellStateCaptured, ClassicSidePanel4Visible, SidePanel4.Visible)
        PerformLayout()
        ' Cleared so a later restore without a new capture falls back to the defaults.
        ClassicMainShellStateCaptured = False
    End Sub

End Class
