Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

' Ribbon commands of the main form that its pieces call by name.
Partial Public Class FrmMain

    ''' <summary>Ends the user's session after a confirmation: other screens close and the startup flow signs in again.</summary>
    Private Sub BarLogout_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarLogout.ItemClick
        If XtraMessageBox.Show(Me, "تسجيل الخروج من المستخدم الحالي؟", "تسجيل الخروج", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        VelratoReadOnlyDataLoader.ClearSessionCache()
        SetUserHistory(0, 0, "تسجيل الخروج", "تسجيل خروج من النظام باسم مستخدم: [ " & UserCaption & " ]  عند الساعة: " & Now & " ")
        For Each openForm As Form In Application.OpenForms.Cast(Of Form).ToList
            If openForm IsNot Me AndAlso openForm IsNot My.Forms.m_FrmChoseCombany Then openForm.Close()
        Next
        ShiftExitPromptHandled = False
        VelratoStartupCoordinator.Reauthenticate(Me)
    End Sub

    Private Sub BarActiveInfo_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarActiveInfo.ItemClick
        Using activationInfo As New frmActivationInfo()
            activationInfo.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BarHelp_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarHelp.ItemClick
        ZaldaTorRuntime.Open(Me, ZaldaTorEntryPoint.MainShell, Convert.ToString(DataBaseName), SysCompanyName)
    End Sub

    Private Sub BarUpdate_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarUpdate.ItemClick
        Using check As New FrmCheckUpdate()
            check.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BarWhatsApp_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarWhatsApp.ItemClick
        OpenOrActivateWhatsAppCenter(Me)
    End Sub

    ''' <summary>Opens a module's primary form in a main tab from its factory, or brings the open one forward.</summary>
    Private Sub OpenPrimaryWorkspaceForm(moduleKey As String, factory As Func(Of Form))
        OpenOrActivateWorkspaceModule(moduleKey, If(GetWorkspaceCatalogModule(moduleKey)?.Caption, moduleKey), factory)
    End Sub

    ''' <summary>Brings the open WhatsApp center forward, or opens one; a draft, when given, is put into it.</summary>
    Friend Shared Sub OpenOrActivateWhatsAppCenter(owner As IWin32Window, draft As SilaWhatsAppCenterDocumentDraft)
        Dim center = Application.OpenForms.OfType(Of FrmWhatsAppCenter)().FirstOrDefault()
        If center Is Nothing Then
            center = New FrmWhatsAppCenter()
            center.Show(owner)
        Else
            center.Activate()
        End If
        If draft IsNot Nothing Then center.ApplyIndividualDraft(draft)
    End Sub

    ''' <summary>True when a saved shortcut is the one for the current route (same key, as the save and remove paths compare them).</summary>
    Private Shared Function IsCurrentWorkspaceShortcut(currentShortcut As SilaWorkspaceShortcutDefinition, shortcut As SilaWorkspaceShortcutDefinition) As Boolean
        Return shortcut IsNot Nothing AndAlso String.Equals(shortcut.Key, currentShortcut.Key, StringComparison.Ordinal)
    End Function
    ''' <summary>Reloads the user's saved shortcuts for the session key and binds the ones that still resolve; False when the load failed or went stale.</summary>
    Private Async Function RefreshWorkspaceShortcutsAsync(sessionKey As VelratoWorkspaceShortcutSessionKey) As Task(Of Boolean)
        If sessionKey Is Nothing Then Return False
        Dim requestVersion = Threading.Interlocked.Increment(_workspaceShortcutRefreshVersion)
        _workspaceShortcutSessionKey = sessionKey
        Dim loadResult = Await _workspaceShortcutService.LoadResultAsync(sessionKey)
        If Not loadResult.Success OrElse Not IsWorkspaceShortcutRequestCurrent(requestVersion, sessionKey) Then Return False
        Dim authorizationCache As New Dictionary(Of String, SilaWorkspaceAuthorizationSnapshot)(StringComparer.OrdinalIgnoreCase)
        _workspaceResolvedShortcuts.Clear()
        For Each stored In loadResult.Items
            Dim resolved = ResolveWorkspaceShortcut(stored, authorizationCache)
            If resolved IsNot Nothing Then _workspaceResolvedShortcuts.Add(resolved)
        Next
        workspaceHome.BindShortcuts(_workspaceResolvedShortcuts)
        RefreshWorkspaceShortcutBinders()
        UpdateWorkspaceShortcutAction()
        Return True
    End Function

    ''' <summary>Reloads the shortcuts for the current session (after permissions change).</summary>
    Friend Sub RefreshWorkspaceShortcuts()
        Dim ignored = RefreshWorkspaceShortcutsAsync(VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue))
    End Sub

    ''' <summary>The commands the workspace catalog must cover: each allowed item link of each allowed group of the pages, in ribbon order.</summary>
    Private Iterator Function EnumerateWorkspaceExpectedRibbonCommands(sourcePages As IEnumerable(Of DevExpress.XtraBars.Ribbon.RibbonPage)) As IEnumerable(Of WorkspaceExpectedRibbonCommand)
        If sourcePages Is Nothing Then Return
        For Each sourcePage In sourcePages
            If sourcePage Is Nothing Then Continue For
            For Each sourceGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup In sourcePage.Groups
                If Not WorkspaceCatalogGroupAllowedForExpectation(sourceGroup, sourcePage) Then Continue For
                Dim order = 0
                For Each link As BarItemLink In sourceGroup.ItemLinks
                    If WorkspaceCatalogExpectedItemCanBeCommand(link.Item, link) Then
                        Dim caption = WorkspaceCatalogCleanCaption(link.DisplayCaption)
                        If caption.Length = 0 Then caption = WorkspaceCatalogCleanCaption(link.Item.Caption)
                        Yield New WorkspaceExpectedRibbonCommand With {.SourcePage = sourcePage, .SourceGroup = sourceGroup, .SourceItem = link.Item, .SourceLink = link, .ItemOrder = order, .Caption = caption}
                    End If
                    order += 1
                Next
            Next
        Next
    End Function

    Private Shared Function WorkspaceCatalogModuleOwnsPage(definition As VelratoWorkspaceModuleDefinition, sourcePage As DevExpress.XtraBars.Ribbon.RibbonPage) As Boolean
        Return definition IsNot Nothing AndAlso sourcePage IsNot Nothing AndAlso
            (definition.SourcePage Is sourcePage OrElse String.Equals(definition.SourcePageName, sourcePage.Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function WorkspaceCatalogCoverageGroupMatches(commandGroup As VelratoWorkspaceCommandGroupDefinition, sourceGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As Boolean
        Return commandGroup IsNot Nothing AndAlso sourceGroup IsNot Nothing AndAlso
            (commandGroup.SourceGroup Is sourceGroup OrElse String.Equals(commandGroup.SourceGroupName, sourceGroup.Name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The module that owns the page and already holds a group built from the source group.</summary>
    Private Shared Function WorkspaceCatalogCoverageOwnerMatches(definition As VelratoWorkspaceModuleDefinition, sourcePage As DevExpress.XtraBars.Ribbon.RibbonPage, sourceGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As Boolean
        Return WorkspaceCatalogModuleOwnsPage(definition, sourcePage) AndAlso
            definition.Groups.Any(Function(commandGroup) WorkspaceCatalogCoverageGroupMatches(commandGroup, sourceGroup))
    End Function

    ''' <summary>True when the command, placed in its group, projects to the expected key.</summary>
    Private Function WorkspaceCatalogProjectionKeyMatches(expectedProjectionKey As String, commandGroup As VelratoWorkspaceCommandGroupDefinition, command As VelratoWorkspaceCommandDefinition) As Boolean
        If String.IsNullOrEmpty(expectedProjectionKey) OrElse commandGroup Is Nothing Then Return False
        Dim ownerPage = WorkspaceCatalogOwnerPage(commandGroup.SourceGroup)
        Return String.Equals(expectedProjectionKey,
                             WorkspaceCatalogProjectionKey(If(ownerPage Is Nothing, String.Empty, ownerPage.Name), commandGroup.SourceGroupName, command),
                             StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>Brings the active root's tab, the shortcut action and the interaction state up to date after a cancelled read.</summary>
    Private Sub RefreshWorkspaceActiveChrome(activeRoot As Form)
        If IsDisposed OrElse Disposing Then Return
        If activeRoot IsNot Nothing AndAlso Not activeRoot.IsDisposed Then ApplyWorkspaceTabPresentation(activeRoot, activeRoot)
        UpdateWorkspaceShortcutAction()
        UpdateWorkspaceInteractionState()
    End Sub

    ''' <summary>Warms the workspace reference lists (sheets, document type names, stores) the home and shortcuts read.</summary>
    Private Function BeginWorkspaceReferenceWarmup() As Task
        Return VelratoWorkspaceReferenceCache.WarmAsync()
    End Function

    ''' <summary>
    ''' With a shift of the user still open, asks before closing or switching; False keeps the
    ''' program as it is. A Yes is remembered so the close that follows does not ask again.
    ''' </summary>
    Private Function ConfirmOpenShiftBeforeExit(caption As String, switching As Boolean) As Boolean
        Dim openShift As Long = 0
        Try
            openShift = SilaShiftService.GetOpenShiftID(-1L)
        Catch ex As Exception
            Trace.TraceWarning("SILA_SHIFT_EXIT READ_FAILED " & ex.GetType().Name)
        End Try
        If openShift <> 0 AndAlso
           XtraMessageBox.Show(Me, "لديك وردية مفتوحة لم تُغلق. هل تريد " & If(switching, "المتابعة", "إغلاق النظام") & " وترك الوردية مفتوحة؟",
                               caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
        ShiftExitPromptHandled = True
        Return True
    End Function

    ''' <summary>After the alerts center closes: the badge is read again, and a missing background service (which raises the alerts) is reported.</summary>
    Private Sub CheckServiceExistanceOnClose(sender As Object, e As FormClosedEventArgs)
        RemoveHandler DirectCast(sender, Form).FormClosed, AddressOf CheckServiceExistanceOnClose
        If IsDisposed OrElse Disposing Then Return
        RefreshSystemAlertsBadgeAsync()
        Dim state = VelratoServiceInstaller.ServiceState.Unknown
        Try
            state = VelratoServiceInstaller.QueryState()
        Catch ex As Exception
            Trace.TraceWarning("SILA_SERVICE_CHECK FAILED " & ex.GetType().Name)
        End Try
        If state = VelratoServiceInstaller.ServiceState.NotInstalled Then
            XtraMessageBox.Show(Me, "خدمة النظام غير مثبتة على هذا الجهاز، فلا تُجمع التنبيهات في الخلفية.", "التنبيهات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>The cloud status item: opens activation for the selected trial company.</summary>
    Private Sub ShowCloudActivation()
        Dim selected = SilaCloudRuntime.SelectedCloudCompany
        If selected Is Nothing Then Return
        Using activation As New frmActivate(selected)
            activation.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' While online, judges this device's branch copy against the company once per company (at
    ''' most once a minute while it can't be judged); a copy of another company is shown on the
    ''' branch status line.
    ''' </summary>
    Private Async Sub ProveBranchBinding()
        Dim key = BranchCompanyKey()
        If _branchBindingBusy OrElse String.IsNullOrWhiteSpace(key) OrElse
           String.Equals(_branchBindingDoneKey, key, StringComparison.OrdinalIgnoreCase) OrElse
           (Date.UtcNow - _branchBindingStamp).TotalSeconds < 60 Then Return
        Dim profile = VelratoBranchProfileStore.TryLoad(key)
        If profile Is Nothing Then Return
        _branchBindingBusy = True
        Try
            Dim companyConnection = OBJ.SQLconn.ConnectionString
            Dim verdict = Await Task.Run(Function()
                                             SilaBranchBinding.CacheCompany(key, companyConnection)
                                             Return SilaBranchBinding.GuardOpen("online", profile)
                                         End Function)
            _branchBindingStamp = Date.UtcNow
            If verdict <> SilaBranchBinding.Verdict.Unknown Then _branchBindingDoneKey = key
            If verdict = SilaBranchBinding.Verdict.Other AndAlso Not IsDisposed AndAlso _branchItems IsNot Nothing Then _branchItems.ShowNotice(SilaBranchBinding.BlockedLine)
        Catch ex As Exception
            _branchBindingStamp = Date.UtcNow
            Trace.TraceWarning("SILA_BRANCH_BINDING PROVE_FAILED " & ex.GetType().Name)
        Finally
            _branchBindingBusy = False
        End Try
    End Sub

    ''' <summary>Progress of the branch send, shown on the wait form and the branch status line.</summary>
    Private Sub UpdateSplashStatus(message As String)
        If IsDisposed OrElse Disposing Then Return
        If InvokeRequired Then
            BeginInvoke(New Action(Of String)(AddressOf UpdateSplashStatus), message)
            Return
        End If
        If DevExpress.XtraSplashScreen.SplashScreenManager.Default IsNot Nothing Then DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription(message)
        If _branchItems IsNot Nothing Then _branchItems.ShowNotice(message)
    End Sub

    Private Sub BarScheduler_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarScheduler.ItemClick
        ShowWorkspaceAwareForm(New FrmScheduler(), Me)
    End Sub

    Private Sub BarFatoraHajez_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarFatoraHajez.ItemClick
        ShowWorkspaceAwareForm(New FrmBooking(), Me)
    End Sub

    Private Sub BarRoomHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarRoomHaraka.ItemClick
        ShowWorkspaceAwareForm(New FrmRoomHajeHaraka(), Me)
    End Sub

    Private Sub BarRoom_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarRoom.ItemClick
        ShowWorkspaceAwareForm(New FrmRoom(), Me)
    End Sub

    ''' <summary>Attendance: opens the fingerprint system (BioTime) at the address kept in the settings' BioTime page.</summary>
    Private Sub BarBioTime_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarBioTime.ItemClick
        Dim url = If(ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("BioTimeUrl"), Convert.ToString(ProgDr("BioTimeUrl")).Trim(), "")
        ' The refreshed settings row reads an unset address as "0", which counts as unset, the same as blank.
        If url = "" OrElse url = "0" Then
            XtraMessageBox.Show(Me, "لم يُحدَّد عنوان نظام البصمة BioTime في الإعدادات.", "الحضور والانصراف", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
    End Sub

    ''' <summary>The WhatsApp code on the side panel opens the same chat as the login screen's contact line.</summary>
    Private Sub PictureBoxQR_Click(sender As Object, e As EventArgs) Handles PictureBoxQR.Click
        FrmLogin.OpenVelratoWhatsApp(sender, e)
    End Sub

    ''' <summary>A home section folded or unfolded is stored for the user's group, as the sidebar applies it at the next start; a failed save is only traced.</summary>
    Private Async Sub workspaceHome_SectionCollapseChanged(key As String, collapsed As Boolean) Handles workspaceHome.SectionCollapseChanged
        Try
            Await SilaWorkspaceGroupHomeSectionService.SaveForSessionAsync(VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue), key, collapsed)
        Catch ex As Exception
            Trace.TraceWarning("SILA_HOME_SECTION SAVE_FAILED " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>Fingerprint of the view modules at the last sidebar residency pass.</summary>
    Private _sidebarLastResidencyFingerprint As String = String.Empty
    ''' <summary>Set when a sidebar residency pass was applied, so later passes can be skipped.</summary>
    Private Skip_Sidebar As Boolean

    ''' <summary>
    ''' The resident view modules (retained module forms that keep a persistent view), oldest use
    ''' first, as one text: it changes whenever such a module opens, closes or is used again.
    ''' </summary>
    Private Function ViewModuleFingerprint() As String
        Return String.Join("|", _workspaceNavigationService.GetRetainedModules().
            Where(Function(moduleForm) TypeOf moduleForm Is ISilaWorkspacePersistentViewModule AndAlso DirectCast(moduleForm, ISilaWorkspacePersistentViewModule).HasPersistentView).
            Select(Function(moduleForm) If(TryCast(moduleForm, ISilaWorkspaceModuleRoot)?.ModuleDefinition?.Key, moduleForm.Name)))
    End Function

End Class
