' Decides which main-form ribbon pages, groups and buttons are shown and enabled, and runs the
' form's load and pre-login reset. The security pass walks each page, then its groups, then the
' button links in each group, so results computed for a parent gate its children; buttons not
' linked from any main page are then handled on their own. The gate methods only ever hide or
' disable, so they can only narrow what an earlier pass left visible, while the restore method
' puts every element back to its baseline. The load handler either refreshes an already
' authenticated shell or runs program setup and login, then prepares the authenticated ribbon and
' status bar.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraGrid
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' A button ends visible only when every structural check holds (baselines, system type, page,
    ''' group and own permissions) and, unless it is an excluded system item, the page, group and
    ''' own security rows also allow it. Groups and pages are then shown if their own checks pass or
    ''' if anything inside them ended visible, and are hidden again when nothing inside is visible.
    ''' </summary>
    Private Sub ApplyRibbonSecurityHierarchy()

        ' Collects every button reached through a main page group, so the final loop handles only
        ' buttons that no main page links to.
        Dim securityColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each page As RibbonPage In GetMainRibbonPages()
            If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Name) Then Continue For

            Dim PageBaseline As Boolean = GetPageBaseline(page)
            Dim PageSecurityRowExists As Boolean = SecurityColumnAllowed(page.Name, True)
            Dim PagePermissionAvailable As Boolean = RibbonPermissionAvailable(page.Name)
            Dim PageSystemTypeAllowed As Boolean = SystemTypeAllowsPermission(page.Name)
            Dim PageHasExcludedSystemItem As Boolean = PageContainsExcludedSystemItem(page)
            Dim PageHasVisibleGroup As Boolean = False

            For Each group As RibbonPageGroup In page.Groups
                If group Is Nothing OrElse String.IsNullOrWhiteSpace(group.Name) Then Continue For

                Dim GroupBaseline As Boolean = GetGroupBaseline(group)
                Dim GroupSecurityRowExists As Boolean = SecurityColumnAllowed(group.Name, True)
                Dim GroupPermissionAvailable As Boolean = RibbonPermissionAvailable(group.Name)
                Dim GroupSystemTypeAllowed As Boolean = SystemTypeAllowsPermission(group.Name)
                Dim GroupHasExcludedSystemItem As Boolean = GroupContainsExcludedSystemItem(group)
                Dim GroupSkipsParentSystemType As Boolean = GroupIgnoresParentSystemType(group)
                Dim GroupBaseVisible As Boolean = PageBaseline AndAlso GroupBaseline
                Dim GroupSecurityRowAllowed As Boolean = PageSecurityRowExists AndAlso GroupSecurityRowExists
                ' A group flagged to ignore its parent can pass even when the page's system type
                ' fails, but its own system type must still pass; e.g. page False, skip True,
                ' group True gives True, while group False always gives False.
                Dim GroupSystemTypeStructurallyAllowed As Boolean = (PageSystemTypeAllowed OrElse GroupSkipsParentSystemType) AndAlso GroupSystemTypeAllowed
                Dim GroupHasVisibleItem As Boolean = False

                For Each link As BarItemLink In group.ItemLinks
                    Dim btn As BarButtonItem = TryCast(link.Item, BarButtonItem)
                    If btn Is Nothing OrElse String.IsNullOrWhiteSpace(btn.Name) Then Continue For

                    securityColumns.Add(btn.Name)

                    Dim ItemPermissionAvailable As Boolean = RibbonPermissionAvailable(btn.Name)
                    ' Example: page permission False with the group skipping its parent still
                    ' passes the parenthesised clause, so the item depends on the other four
                    ' terms; with skip False the item is blocked no matter what else holds.
                    Dim ItemSecurityStructurallyAllowed As Boolean = GroupBaseVisible AndAlso
                                                                     GroupSystemTypeStructurallyAllowed AndAlso
                                                                     ItemPermissionAvailable AndAlso
                                                                     (PagePermissionAvailable OrElse GroupSkipsParentSystemType) AndAlso
                                                                     GroupPermissionAvailable

                    Dim ItemEffectiveVisible As Boolean
                    ' Excluded system items ignore every security row (page, group and own) and
                    ' depend only on the structural checks.
                    If ExcludedSystemRibbonItems.Contains(btn.Name) Then
                        ItemEffectiveVisible = ItemSecurityStructurallyAllowed
                    Else
                        Dim ItemSecurityRowAllowed As Boolean = SecurityColumnAllowed(btn.Name, True)
                        ItemEffectiveVisible = ItemSecurityStructurallyAllowed AndAlso GroupSecurityRowAllowed AndAlso ItemSecurityRowAllowed
                    End If

                    ' A visible item gets its baseline visibility rather than a fixed value, so an
                    ' item hidden at design time stays hidden; enabling needs both the enabled
                    ' baseline and effective visibility.
                    btn.Visibility = If(ItemEffectiveVisible, GetItemVisibilityBaseline(btn), BarItemVisibility.Never)
                    btn.Enabled = GetItemBaseline(btn) AndAlso ItemEffectiveVisible

                    If ItemEffectiveVisible Then
                        GroupHasVisibleItem = True
                    End If
                Next

                Dim GroupParentPermissionSatisfied As Boolean = PagePermissionAvailable OrElse GroupSkipsParentSystemType

                Dim GroupReadyForContent As Boolean = GroupBaseVisible AndAlso
                                                      GroupSystemTypeStructurallyAllowed AndAlso
                                                      GroupParentPermissionSatisfied AndAlso
                                                      GroupPermissionAvailable

                ' A failing group security row can be overridden when the group holds an excluded
                ' system item, because such items never consult security rows.
                Dim GroupSecurityGateSatisfied As Boolean = GroupSecurityRowAllowed OrElse GroupHasExcludedSystemItem

                Dim GroupEffectiveVisible As Boolean = GroupReadyForContent AndAlso GroupSecurityGateSatisfied

                ' Even when the group's own checks fail it stays shown if any of its buttons ended
                ' visible, so a visible button is not left inside a hidden group.
                group.Visible = If(GroupEffectiveVisible, True, GroupHasVisibleItem)

                ' A group that passed its own checks is still hidden when
                ' RibbonGroupHasVisibleItems reports nothing visible inside it, so empty groups
                ' are not shown.
                If group.Visible AndAlso Not RibbonGroupHasVisibleItems(group) Then
                    group.Visible = False
                End If

                If group.Visible Then
                    PageHasVisibleGroup = True
                End If
            Next

            ' Page-level rule mirroring the group one: a missing page security row is replaced by
            ' the page containing an excluded system item.
            Dim PageReadyForContent As Boolean = PageBaseline AndAlso
                                                 PageSystemTypeAllowed AndAlso
                                                 PagePermissionAvailable AndAlso
                                                 (PageSecurityRowExists OrElse PageHasExcludedSystemItem)

            page.Visible = If(PageReadyForContent, True, PageHasVisibleGroup)

            If page.Visible AndAlso Not RibbonPageHasVisibleGroups(page) Then
                page.Visible = False
            End If
        Next

        ' Buttons not linked from any main page get no page or group checks: their own permission
        ' decides, plus their security row only when SecurityColumnExists reports one.
        For Each rawItem As BarItem In RibbonControl1.Manager.Items
            Dim btn As BarButtonItem = TryCast(rawItem, BarButtonItem)
            If btn Is Nothing OrElse String.IsNullOrWhiteSpace(btn.Name) Then Continue For
            If securityColumns.Contains(btn.Name) Then Continue For

            Dim PermissionAvailable As Boolean = RibbonPermissionAvailable(btn.Name)
            Dim ItemEffectiveVisible As Boolean

            If ExcludedSystemRibbonItems.Contains(btn.Name) Then
                ItemEffectiveVisible = PermissionAvailable
            ElseIf SecurityColumnExists(btn.Name) Then
                ItemEffectiveVisible = PermissionAvailable AndAlso SecurityColumnAllowed(btn.Name, True)
            Else
                ItemEffectiveVisible = PermissionAvailable
            End If

            btn.Visibility = If(ItemEffectiveVisible, GetItemVisibilityBaseline(btn), BarItemVisibility.Never)
            btn.Enabled = GetItemBaseline(btn) AndAlso ItemEffectiveVisible
        Next
    End Sub

    ''' <summary>
    ''' Resets pages, groups and every named bar item, not only buttons, to their stored baselines,
    ''' undoing anything the security and gate passes changed.
    ''' </summary>
    Private Sub RestoreRibbonSecurityBaseline()
        For Each page As RibbonPage In GetMainRibbonPages()
            If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Name) Then Continue For

            page.Visible = GetPageBaseline(page)
            For Each group As RibbonPageGroup In page.Groups
                If group Is Nothing OrElse String.IsNullOrWhiteSpace(group.Name) Then Continue For
                group.Visible = GetGroupBaseline(group)
            Next
        Next

        For Each item As BarItem In RibbonControl1.Manager.Items
            If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.Name) Then Continue For
            item.Enabled = GetItemBaseline(item)
            item.Visibility = GetItemVisibilityBaseline(item)
        Next
    End Sub

    ''' <summary>
    ''' Hides, and never reveals, anything whose permission or system type fails, whatever
    ''' visibility an earlier pass set.
    ''' </summary>
    Private Sub ApplyRibbonAvailabilityGates()
        For Each page As RibbonPage In GetMainRibbonPages()
            If page Is Nothing OrElse String.IsNullOrWhiteSpace(page.Name) Then Continue For

            Dim PagePermissionAvailable As Boolean = RibbonPermissionAvailable(page.Name)
            Dim PageSystemTypeAllowed As Boolean = SystemTypeAllowsPermission(page.Name)

            For Each group As RibbonPageGroup In page.Groups
                If group Is Nothing OrElse String.IsNullOrWhiteSpace(group.Name) Then Continue For

                Dim GroupPermissionAvailable As Boolean = RibbonPermissionAvailable(group.Name)
                Dim GroupSystemTypeAllowed As Boolean = SystemTypeAllowsPermission(group.Name)
                Dim GroupSkipsParentSystemType As Boolean = GroupIgnoresParentSystemType(group)
                Dim GroupStructurallyPassesSystemType As Boolean = PageSystemTypeAllowed OrElse GroupSkipsParentSystemType

                For Each link As BarItemLink In group.ItemLinks
                    Dim btn As BarButtonItem = TryCast(link.Item, BarButtonItem)
                    If btn Is Nothing OrElse String.IsNullOrWhiteSpace(btn.Name) Then Continue For

                    ' An item can escape failing page checks through its group's skip flag or its
                    ' own PermissionIgnoresParentSystemType, but failing group checks or its own
                    ' permission always hide it.
                    Dim ItemIgnoresParentSystemType As Boolean = GroupSkipsParentSystemType OrElse PermissionIgnoresParentSystemType(btn.Name)
                    If ((Not PageSystemTypeAllowed OrElse Not PagePermissionAvailable) AndAlso Not ItemIgnoresParentSystemType) OrElse
                       (Not GroupSystemTypeAllowed OrElse Not GroupPermissionAvailable OrElse Not RibbonPermissionAvailable(btn.Name)) Then
                        btn.Visibility = BarItemVisibility.Never
                        btn.Enabled = False
                    End If
                Next

                ' A group failing its own checks is hidden here only when no visible items remain;
                ' the next check then hides any empty group whether or not its checks passed.
                If (Not GroupStructurallyPassesSystemType OrElse Not GroupSystemTypeAllowed OrElse Not GroupPermissionAvailable) AndAlso Not RibbonGroupHasVisibleItems(group) Then
                    group.Visible = False
                End If

                If group.Visible AndAlso Not RibbonGroupHasVisibleItems(group) Then
                    group.Visible = False
                End If
            Next

            ' Same two-step rule at page level: a failing page survives while it still has visible
            ' groups, and an empty page is hidden regardless.
            If (Not PageSystemTypeAllowed OrElse Not PagePermissionAvailable) AndAlso Not RibbonPageHasVisibleGroups(page) Then
                page.Visible = False
            End If

            If page.Visible AndAlso Not RibbonPageHasVisibleGroups(page) Then
                page.Visible = False
            End If
        Next

        ' Covers every button in the manager, including those handled above, so any button lacking
        ' permission ends hidden and disabled.
        For Each rawItem As BarItem In RibbonControl1.Manager.Items
            Dim btn As BarButtonItem = TryCast(rawItem, BarButtonItem)
            If btn Is Nothing OrElse String.IsNullOrWhiteSpace(btn.Name) Then Continue For
            If RibbonPermissionAvailable(btn.Name) Then Continue For
            btn.Visibility = BarItemVisibility.Never
            btn.Enabled = False
        Next
    End Sub

    Private Sub ApplyShiftSettingGroupGate()
        ' With OrElse, IsCurrentUserShiftEmployee is not called when the "Shifts" scope is already
        ' denied.
        If Not PermissionScopeAllowed("Shifts") OrElse Not SilaShiftService.IsCurrentUserShiftEmployee() Then
            HideShiftSettingGroup()
        End If
    End Sub

    Private Sub HideShiftSettingGroup()
        BarShiftOpen.Visibility = BarItemVisibility.Never
        BarShiftOpen.Enabled = False
        BarShiftJoin.Visibility = BarItemVisibility.Never
        BarShiftJoin.Enabled = False
        BarShiftClose.Visibility = BarItemVisibility.Never
        BarShiftClose.Enabled = False

        RibbonPageGroup_ShiftSetting.Visible = False
        ' The Setting page is hidden only when removing the shift group leaves it with no visible
        ' groups.
        If RibbonPageSetting.Visible AndAlso Not RibbonPageHasVisibleGroups(RibbonPageSetting) Then
            RibbonPageSetting.Visible = False
        End If
    End Sub

    Private Sub ApplyBranchSwitchGate()
        ' The switch button stays untouched only when a branch session is active and switching is
        ' allowed at this moment.
        If Not SilaBranchSession.Active() OrElse Not SilaBranchSession.CanSwitchNow() Then
            BarSwitchBranch.Visibility = BarItemVisibility.Never
            BarSwitchBranch.Enabled = False
        End If
    End Sub

    Private Sub ApplySubLedgerCardGate()
        ' Each of the six card buttons is hidden and disabled when its name appears in the
        ' returned set; names absent from the set leave the button unchanged.
        Dim Hidden As HashSet(Of String) = VelratoPartyLinkService.SubLedgerHiddenCardItems()

        If Hidden.Contains("BarCustomer") Then
            BarCustomer.Visibility = BarItemVisibility.Never
            BarCustomer.Enabled = False
        End If
        If Hidden.Contains("BarSupplier") Then
            BarSupplier.Visibility = BarItemVisibility.Never
            BarSupplier.Enabled = False
        End If
        If Hidden.Contains("BarEmployee") Then
            BarEmployee.Visibility = BarItemVisibility.Never
            BarEmployee.Enabled = False
        End If
        If Hidden.Contains("BarMandob") Then
            BarMandob.Visibility = BarItemVisibility.Never
            BarMandob.Enabled = False
        End If
        If Hidden.Contains("BarOtherMaden") Then
            BarOtherMaden.Visibility = BarItemVisibility.Never
            BarOtherMaden.Enabled = False
        End If
        If Hidden.Contains("BarOtherDaen") Then
            BarOtherDaen.Visibility = BarItemVisibility.Never
            BarOtherDaen.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Copies the active skin and palette into the user row, but not while authenticated
    ''' presentation is being prepared, while the theme policy itself is applying, or before a user
    ''' row exists.
    ''' </summary>
    Private Sub ThemeChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _preparingAuthenticatedPresentation Then Return
        If VelratoProductThemePolicy.IsApplying Then Return
        If IsNothing(UserDr) Then Return

        ' The column checks let user tables without these fields pass through unchanged.
        If UserDr.Table.Columns.Contains("SkinName") Then
            UserDr("SkinName") = UserLookAndFeel.Default.ActiveSkinName
        End If

        If UserDr.Table.Columns.Contains("PaletteName") Then
            UserDr("PaletteName") = UserLookAndFeel.Default.ActiveSvgPaletteName
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh context menu on every right-click over the tabbed area; the hit tab, if any,
    ''' decides which close entries appear.
    ''' </summary>
    Private Sub XtraTabbedMdiManager1_MouseUp(ByVal sender As Object, ByVal e As Windows.Forms.MouseEventArgs) Handles XtraTabbedMdiManager1.MouseUp
        If e.Button = MouseButtons.Right Then

            Dim tabPage As DevExpress.XtraTabbedMdi.XtraMdiTabPage
            tabPage = TryCast(XtraTabbedMdiManager1.CalcHitInfo(e.Location).Page, DevExpress.XtraTabbedMdi.XtraMdiTabPage)

            Dim child As Form = If(tabPage IsNot Nothing, tabPage.MdiChild, Nothing)
            Dim menu As New ContextMenuStrip With {.RightToLeft = RightToLeft.Yes}

            ' The entry that closes only the clicked tab is offered just for tabs that are not
            ' protected.
            If child IsNot Nothing AndAlso Not IsProtectedTab(child) Then

                menu.Items.Add("إغلاق هذه الشاشة", Nothing,
                   Sub(sender1 As Object, e1 As EventArgs) child.Close())

            End If

            ' Closing the other tabs is offered even on a protected tab, because CloseOpenTabs
            ' keeps the form it is given.
            If child IsNot Nothing Then
                menu.Items.Add("إغلاق الشاشات الأخرى", Nothing,
                   Sub(sender1 As Object, e1 As EventArgs) CloseOpenTabs(child))
            End If

            ' Always offered, even when no tab was hit; passing Nothing keeps only protected tabs.
            menu.Items.Add("إغلاق كل الشاشات", Nothing,
               Sub(sender1 As Object, e1 As EventArgs) CloseOpenTabs(Nothing))

            AddHandler menu.Closed,
               Sub(s As Object, args As ToolStripDropDownClosedEventArgs)
                   RibbonBsMenus.Visibility = BarItemVisibility.Always
                   ' Disposal is queued with BeginInvoke so the menu is not disposed while its own
                   ' Closed event is still running.
                   BeginInvoke(New Action(AddressOf menu.Dispose))
               End Sub

            menu.Show(Cursor.Position)

        End If
    End Sub

    ''' <summary>
    ''' Nothing, disposed forms and the workspace home page are never closed by the tab menu.
    ''' </summary>
    Private Function IsProtectedTab(ByVal child As Form) As Boolean
        Return child Is Nothing OrElse child.IsDisposed OrElse TypeOf child Is FrmWorkspaceHomePage
    End Function

    ''' <summary>
    ''' Iterates a snapshot because closing a child changes MdiChildren. It stops at the first child
    ''' that is still alive and visible after Close, such as one that cancelled closing, leaving the
    ''' later ones open.
    ''' </summary>
    Friend Sub CloseOpenTabs(ByVal keep As Form)
        For Each child As Form In MdiChildren.ToArray()
            If child Is keep OrElse IsProtectedTab(child) Then Continue For
            child.Close()
            If Not child.IsDisposed AndAlso child.Visible Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' The flag attaches the theme handler once even if Load runs more than once. Nothing else
    ''' happens while the shell state is Uninitialized.
    ''' </summary>
    Public Sub Frm_Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not ThemeHandlerAttached Then
            AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
            ThemeHandlerAttached = True
        End If

        SilaScreenLayoutMenuHelper.Start()
        SilaWorkspacePerformanceTrace.SetMainFormForMonitoring(Me)

        If _shellDisplayState <> SilaMainShellDisplayState.Uninitialized Then
            ' An already prepared and authenticated session only refreshes branding; the classic
            ' shell also reapplies its branding visibility and returns, and other states end here
            ' without the login path.
            If AtomicSessionPrepared AndAlso AuthenticatedSessionInitialized Then
                ConfigureProductBranding()
                If _shellDisplayState = SilaMainShellDisplayState.Classic Then
                    ApplyClassicBrandingVisibility()
                    Return
                End If
            Else
                Dim ProgrammDoesExist As Boolean = False

                If Not IsNothing(ProgDr) Then
                    ProgrammDoesExist = True
                End If
                If SystemTypeName = VelratoName Then
                    PictureSideLogo.Image = BrandImage("Velrato_Logo_Side", Function() My.Resources.Velrato_Logo_Side, False)

                ElseIf SystemTypeName = PelvatixName Then
                    PictureSideLogo.Image = My.Resources.Pelvatix_logo_side

                End If

                ' First-time setup and the login dialog run only when program settings had not
                ' been loaded on entry.
                If Not ProgrammDoesExist Then
                    Try
                        Dim Frm_Load As New FrmLoad

                        FrmLogin.Frm_login_Load(Nothing, Nothing)
                        FrmLogin.Prog_Setting()

                        If IsNothing(ProgDr) Then

                            ' Startup cannot continue without the program settings row, so the
                            ' process ends if loading it still left ProgDr empty.
                            System.Diagnostics.Process.GetCurrentProcess().Kill()

                        End If

                        Dim identityCacheError As String = ""
                        ' A warning appears only when the call fails with a non-empty message that
                        ' is not on the ignorable list.
                        If Not SilaDatabaseSchemaUpdateService.EnsureIdentityCacheOff(OBJ.SQLconn.ConnectionString, identityCacheError) AndAlso
                           identityCacheError.Trim() <> "" AndAlso
                           Not SilaDatabaseSchemaUpdateService.IsIgnorableIdentityCacheError(identityCacheError) Then
                            XtraMessageBox.Show(identityCacheError, "Identity Cache", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If

                        Frm_Load.SqlConnectionString = OBJ.SQLconn.ConnectionString
                        ' DoWork runs on the thread pool and is not awaited, so loading continues
                        ' at once.
                        Threading.Tasks.Task.Run(AddressOf Frm_Load.DoWork)

                        ScheduleDeferredStartupWork()

                        PictureEditLogo.Visible = False

                        ' System types 4 and 5 each hide a fixed set of pages; other values hide
                        ' none here.
                        If OBJ.ToDec(ProgDr("SystemType"), Nothing) = 4 Then

                            RibbonPage_GarmetraAmal.Visible = False
                            RibbonPageFixedAssets.Visible = False
                            BarFatoraAndHajez.Visibility = CType(-1, BarItemVisibility)

                            RibbonPageGroup_Hajez.Visible = True

                            ' For any user other than 0, the button is disabled when the user
                            ' row's BarFatoraPay is 0.
                            If OBJ.ToDec(User, Nothing) <> 0 Then
                                If UserDr("BarFatoraPay") = 0 Then
                                    BarFatoraAndHajez.Enabled = False
                                End If
                            End If

                        ElseIf OBJ.ToDec(ProgDr("SystemType"), Nothing) = 5 Then

                            RibbonPageAlEsalat.Visible = False
                            RibbonPageCards.Visible = False
                            RibbonPage_GarmetraAmal.Visible = False
                            RibbonPageFixedAssets.Visible = False
                            RibbonPageHesabat.Visible = False

                        End If


                        ' This setting alone decides whether the Welvezo group and its list and
                        ' driver buttons are shown.
                        If (ProgDr("SystemEdit_Welvezo") = 0) Then

                            RibbonPageGroup_Hajez.Visible = False
                            RibbonPageGroup_Welvezo.Visible = False
                            BarWelvezoNaqlList.Visibility = BarItemVisibility.Never
                            BarWelvezoDriver.Visibility = BarItemVisibility.Never
                        Else
                            RibbonPageGroup_Hajez.Visible = True
                            RibbonPageGroup_Welvezo.Visible = True
                            BarWelvezoNaqlList.Visibility = BarItemVisibility.Always
                            BarWelvezoDriver.Visibility = BarItemVisibility.Always
                            RibbonPageGroup_Hajez.Visible = False

                        End If

                    Catch ex As Exception
                        ' Setup failures are reported but do not stop the login dialog from
                        ' opening.
                        XtraMessageBox.Show(ex.Message, "Startup", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                    ' Errors from closing the splash screen are ignored, since it may not be open.
                    Try
                        SplashScreenManager.CloseForm()

                    Catch ex As Exception

                    End Try
                    Dim LoginFrm As New FrmLogin
                    Dim LoginDR As DialogResult
                    LoginDR = LoginFrm.ShowDialog(Me)
                    LoginFrm.Dispose()

                    ' Without a user row after login, the process ends unless User is "0".
                    If IsNothing(UserDr) AndAlso User <> "0" Then
                        System.Diagnostics.Process.GetCurrentProcess().Kill()

                    End If

                    ConfigureProductBranding()
                    ApplyClassicBrandingVisibility()

                    Me.Text = SystemTypeText2
                    RibbonControl1.Enabled = True

                End If

                Try
                    SplashScreenManager.CloseForm()
                Catch ex As Exception
                End Try
                ' Order matters: the shift schema exists before user security is refreshed, and
                ' security is refreshed before the ribbon is prepared for the resolved shell mode;
                ' the depreciation check and shift prompt run only after that.
                SilaShiftService.EnsureShiftSchema()
                SilaShiftService.RefreshCurrentUserSecurity()
                PrepareAuthenticatedRibbon(VelratoMainShellModeResolver.Resolve())
                RunFixedAssetAutoDepreciationCheckOnce()
                SilaShiftService.PromptOpenShiftAfterLogin(Me)

                If OBJ.ToDec(User, Nothing) = 0 Then
                    BarQuery.Visibility = CType(-1, BarItemVisibility)
                End If
                TxtUserName.Caption = UserCaption
                TxtProgVersion.Caption = TelvaBexVersion
                RefreshBranchStatus()
                TxtServerName.Caption = ServerName
                TxtDataBaseName.Caption = DataBaseName
                LblSysCompanyName.Text = SysCompanyName
                BarSysCompanyName.Caption = SysCompanyName

                ' The logo path is the rsc folder under the startup path plus the file name stored
                ' in the settings row; it is shown only if that file exists.
                Dim FileName As String = Application.StartupPath & "\rsc\"

                FileName = FileName & ProgDr("BarcodeReaderImagePath")

                If System.IO.File.Exists(FileName) Then

                    ShowLogoFromFile(FileName)
                End If

                RefreshMainShellModeFromSettings(True)

                Skip_Event = True
                ' Setting TopMost on and then off brings the window to the front without keeping
                ' it above other windows.
                Me.TopMost = True
                Me.TopMost = False
                ScheduleSystemAlertsBadgeRefresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the form to its pre-login state. Setting the state to PreLogin, with
    ''' AtomicSessionPrepared True and AuthenticatedSessionInitialized False, makes the next Load
    ''' skip the early branch and run the setup and login path.
    ''' </summary>
    Public Sub PreparePreLoginShell()
        If IsDisposed Then Return

        CloseWhatsAppAdministrationSurfaces()
        SetRuntimeUserServicesEnabled(False)
        CancelWorkspacePendingOperations()

        ' All layout changes run inside the transition scope, which is disposed when the block
        ' ends.
        Using BeginMainShellTransition()
            _shellDisplayState = SilaMainShellDisplayState.PreLogin
            UseSilaWorkspace = False
            CloseWorkspaceActiveModule()
            ApplyWorkspaceRibbonChrome(False)
            RestoreWorkspaceMainTitleBar()

            ' The classic shell layout is restored only when the workspace shell had been applied,
            ' and the flag is then cleared.
            If WorkspaceMainShellApplied Then RestoreClassicMainShellState()
            WorkspaceMainShellApplied = False
            ConfigureProductBranding()

            If XtraTabbedMdiManager1 IsNot Nothing Then
                XtraTabbedMdiManager1.MdiParent = Nothing
            End If

            ' The ribbon is kept present but hidden and disabled until login completes and Load
            ' enables it again.
            Ribbon = RibbonControl1
            RibbonVisibility = DevExpress.XtraBars.Ribbon.RibbonVisibility.Hidden
            RibbonControl1.Visible = True
            RibbonControl1.Enabled = False
            RibbonStatusBar1.Visible = True
            pnlNewShell.Visible = False
            SidePanelFill.Visible = True
            SidePanelLeft.Visible = False
            SidePanel1.Visible = False
            SidePanel2.Visible = False
            PictureEditLogo.Visible = True
            PictureSideLogo.Visible = False
            PictureBoxQR.Visible = False
            LblSysCompanyName.Visible = False
            LblSysCompanyName.Text = SysCompanyName
            BarSysCompanyName.Caption = SysCompanyName
            TxtUserName.Caption = String.Empty
            TxtBranchName.Visibility = BarItemVisibility.Never
            AtomicSessionPrepared = True
            AuthenticatedSessionInitialized = False
        End Using
    End Sub

End Class
