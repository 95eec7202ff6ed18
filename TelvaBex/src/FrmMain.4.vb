' Wires this part of the main ribbon form. Order tracking and queue buttons send their own item
' name to OpenOrderWorkflowScreen. The marble, archive and guide commands are gated by runtime and
' permission checks, and each gate result is copied into the workspace state dictionaries and
' catalog definitions the form already keeps. The religious calendar runtime is owned through
' _religiousRuntime: it is attached to the classic and workspace panels, its background events are
' moved onto the UI thread, and it is torn down before the form closes. A reusable timer drives
' order reminders, started only after the shell has left its loading state.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraBars.Docking2010.Customization
Imports DevExpress.XtraBars.Docking2010.Views
Imports DevExpress.XtraBars.Docking2010.Views.WindowsUI
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars.Helpers
Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm
#Region "Archive Center"

    ''' <summary>
    ''' Visibility and Enabled are always set together from one flag, so an item the gate hides is
    ''' also never left enabled.
    ''' </summary>
    Private Shared Sub GateOrderTrackingItem(ByVal item As BarButtonItem,
                                             ByVal allowed As Boolean)
        item.Visibility = If(allowed, BarItemVisibility.Always, BarItemVisibility.Never)
        item.Enabled = allowed
    End Sub

    ''' <summary>
    ''' Returns False at once when the order book type maps to no positive bill book type, or when
    ''' Create on that bill book is denied. Otherwise it also asks the workflow host for a
    ''' "fromorder" permission key: an empty key needs no further check, and any other key must pass
    ''' CanExecute.
    ''' </summary>
    Private Shared Function OrderQueueBillAllowed(ByVal orderBookType As Integer) As Boolean
        Dim billBookType = VelratoOrderDocumentFactory.TargetBookType(
            orderBookType,
            SilaDocumentLinkKind.Bill)
        If billBookType <= 0 OrElse Not SilaPermissionEvaluator.CanExecuteDocument(billBookType, "Create", True) Then
            Return False
        End If

        Dim billPermission = SilaOrderWorkflowHost.PermissionKey(billBookType, "fromorder")
        Return billPermission = String.Empty OrElse SilaOrderWorkflowHost.CanExecute(billPermission)
    End Function
    ''' <summary>
    ''' Both tracking buttons share this handler, and the clicked item's Name chooses the screen.
    ''' Renaming either button in the designer changes what OpenOrderWorkflowScreen receives.
    ''' </summary>
    Private Sub BarOrderTracking_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarOrderTrackingShra.ItemClick, BarOrderTrackingPay.ItemClick

        Me.OpenOrderWorkflowScreen(e.Item.Name)

    End Sub
    ''' <summary>
    ''' The queue, fulfil, bill and production tracking buttons all go to the same router, keyed on
    ''' the clicked item's Name.
    ''' </summary>
    Private Sub BarOrderQueue_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles BarOrderQueueProduce.ItemClick, BarOrderQueueFulfil.ItemClick, BarOrderQueueBillShra.ItemClick, BarOrderQueueBillPay.ItemClick, BarOrderProductionTracking.ItemClick

        Me.OpenOrderWorkflowScreen(e.Item.Name)

    End Sub
    Friend Sub ApplyMarbleRibbonGate()
        If RibbonControl1 Is Nothing Then Return

        Dim marbleRuntimeEnabled As Boolean
        ' Any exception while probing the runtime counts as disabled, so the whole marble group
        ' hides instead of the error reaching the caller.
        Try
            marbleRuntimeEnabled = TelvaBexModule.OBJ IsNot Nothing AndAlso
                                   TelvaBexModule.OBJ.SQLconn IsNot Nothing AndAlso
                                   SilaMarbleRuntime.IsEnabled(TelvaBexModule.OBJ.SQLconn.ConnectionString)
        Catch
            marbleRuntimeEnabled = False
        End Try

        ' When the runtime is disabled, all three flags short-circuit to False without consulting
        ' the permission checks.
        Dim catalogAllowed = marbleRuntimeEnabled AndAlso SilaPermissionEvaluator.CanExecuteLegacyField("BarItem", False)
        Dim workerStatementAllowed = marbleRuntimeEnabled AndAlso SilaMarbleRuntime.CanViewWages()
        Dim settingsAllowed = marbleRuntimeEnabled AndAlso SilaMarbleTools.AllowSettingsManagement()

        SetMarbleItemState(BarMarbleCatalog, catalogAllowed)
        SetMarbleItemState(BarMarbleWorkerStatement, workerStatementAllowed)
        SetMarbleItemState(BarMarbleSettings, settingsAllowed)
        ' Slabs has no permission of its own and follows the catalog flag.
        SetMarbleItemState(BarMarbleSlabs, catalogAllowed)

        ' The group is shown only if at least one item is allowed. For example, with the runtime
        ' on and only wages permission, the group appears holding just the worker statement.
        Dim groupVisible = marbleRuntimeEnabled AndAlso (catalogAllowed OrElse workerStatementAllowed OrElse settingsAllowed)
        RibbonPageGroup_Marble.Visible = groupVisible
        ' These assignments add or overwrite keys, so once the ribbon state has been captured, the
        ' recorded marble entries always match this gate rather than the values captured earlier.
        If WorkspaceRibbonStateCaptured Then
            WorkspaceRibbonItemVisibilityState(BarMarbleCatalog.Name) = BarMarbleCatalog.Visibility
            WorkspaceRibbonItemVisibilityState(BarMarbleWorkerStatement.Name) = BarMarbleWorkerStatement.Visibility
            WorkspaceRibbonItemVisibilityState(BarMarbleSettings.Name) = BarMarbleSettings.Visibility
            WorkspaceRibbonItemVisibilityState(BarMarbleSlabs.Name) = BarMarbleSlabs.Visibility
            WorkspaceRibbonGroupVisibleState(RibbonPageGroup_Marble.Name) = groupVisible
        End If
    End Sub
    Private Shared Sub SetMarbleItemState(ByVal item As DevExpress.XtraBars.BarButtonItem,
                                          ByVal allowed As Boolean)
        item.Visibility = If(allowed, BarItemVisibility.Always, BarItemVisibility.Never)
        item.Enabled = allowed
    End Sub
    ''' <summary>
    ''' The gate runs first, so the catalog is rebuilt only after the item visibility and the
    ''' captured workspace state have been updated.
    ''' </summary>
    Public Sub RefreshMarbleRibbonFromSettings()
        ApplyMarbleRibbonGate()
        RefreshWorkspaceCatalog()
    End Sub
    Private Sub BarMarbleCatalog_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) _
        Handles BarMarbleCatalog.ItemClick
        SilaMarbleTools.ShowCatalog(Me, 0L)
    End Sub
    Private Sub BarMarbleWorkerStatement_ItemClick(ByVal sender As Object,
                                                   ByVal e As ItemClickEventArgs) _
        Handles BarMarbleWorkerStatement.ItemClick
        SilaMarbleTools.ShowWorkerStatement(Me)
    End Sub
    Private Sub BarMarbleSettings_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) _
        Handles BarMarbleSettings.ItemClick
        ' A click can reach this handler while the gate has hidden the item, for example through
        ' PerformClick, and such a click is ignored.
        If BarMarbleSettings.Visibility = BarItemVisibility.Never Then Return

        ' The permission is checked again at click time because it may have changed since the gate
        ' last ran. When denied, a warning box is shown and no dialog opens.
        If Not SilaMarbleTools.AllowSettingsManagement() Then
            XtraMessageBox.Show(Me, "عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' The Using block disposes the dialog on every path, and any exception is reported through
        ' ShowError instead of escaping the ribbon event.
        Try
            Using dialog As New FrmMarbleSettings()
                dialog.ShowDialog(Me)
            End Using
        Catch ex As Exception
            SilaMarbleTools.ShowError(Me, ex)
        End Try
    End Sub
    Private Sub BarMarbleSlabs_ItemClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) _
        Handles BarMarbleSlabs.ItemClick
        If BarMarbleSlabs.Visibility = BarItemVisibility.Never Then Return

        Try
            ' The search form serves as an item picker with its own remembered-state key. An
            ' ItemID of zero or less means nothing was chosen, and the form is still disposed when
            ' the method returns.
            Using frm As New FrmSearchItem()
                frm.RememberStateKey = "FrmMain.MarbleRibbon"
                frm.ShowDialog(Me)
                If frm.ItemID <= 0 Then Return

                Dim slabName = String.Empty
                ' A failure reading the focused row's display text is ignored, so the editor still
                ' opens by ID with an empty name.
                Try
                    slabName = Convert.ToString(frm.GridView1.GetFocusedRowCellDisplayText("ItemName"))
                Catch
                End Try
                FrmSlabEditor.Open(Me, frm.ItemID, slabName)
            End Using
        Catch ex As Exception
            SilaMarbleTools.ShowError(Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reshapes the workspace catalog. Marble commands are removed from the other groups, then a
    ''' single marble group built from the ribbon group's links is added to the Settings module, or
    ''' to the sales module when Settings is absent.
    ''' </summary>
    Private Sub PlaceWorkspaceMarbleCommands(
        ByVal modules As List(Of VelratoWorkspaceModuleDefinition))
        If modules Is Nothing OrElse RibbonPageGroup_Marble Is Nothing Then Return

        Dim marbleItemNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            BarMarbleCatalog.Name,
            BarMarbleWorkerStatement.Name,
            BarMarbleSettings.Name,
            BarMarbleSlabs.Name
        }
        ' Ensure the report "كشوف الرخام" opens from the single Marble group and
        ' appears only once across the workbench.
        Dim hasMarbleWagesCommand = False
        For Each catalogModule In modules.Where(Function(candidate) candidate IsNot Nothing _
                                                AndAlso candidate.Groups IsNot Nothing)
            ' The loop walks backwards because a group may be removed at the current index, and
            ' going backwards keeps the remaining indexes valid.
            For index = catalogModule.Groups.Count - 1 To 0 Step -1
                Dim group = catalogModule.Groups(index)
                If group Is Nothing OrElse group.Commands Is Nothing Then Continue For

                ' A reports group that already holds the worker statement keeps it and loses only
                ' slabs, and the flag stops the statement being added again below. Every other
                ' group loses the worker statement.
                If String.Equals(group.SourceGroupName, RibbonPageGroup_HesabatReport.Name,
                                 StringComparison.OrdinalIgnoreCase) AndAlso
                   group.Commands.Any(Function(command) String.Equals(
                       WorkspaceCatalogCommandKey(command),
                       BarMarbleWorkerStatement.Name,
                       StringComparison.OrdinalIgnoreCase)) Then
                    hasMarbleWagesCommand = True
                    group.Commands.RemoveAll(Function(command) String.Equals(
                        WorkspaceCatalogCommandKey(command),
                        BarMarbleSlabs.Name,
                        StringComparison.OrdinalIgnoreCase))
                Else
                    group.Commands.RemoveAll(Function(command) String.Equals(
                        WorkspaceCatalogCommandKey(command),
                        BarMarbleWorkerStatement.Name,
                        StringComparison.OrdinalIgnoreCase))
                End If
                ' Groups emptied by these removals are dropped from the module.
                If group.Commands.Count = 0 Then catalogModule.Groups.RemoveAt(index)
            Next
        Next

        Dim settingsModule = modules.FirstOrDefault(Function(definition) _
            definition IsNot Nothing AndAlso
            String.Equals(definition.Key, "Settings", StringComparison.OrdinalIgnoreCase))
        If settingsModule Is Nothing Then
            settingsModule = modules.FirstOrDefault(Function(definition) _
                definition IsNot Nothing AndAlso
                String.Equals(definition.Key, SalesModuleType, StringComparison.OrdinalIgnoreCase))
        End If
        ' If neither target module exists the method stops here, but the removals above have
        ' already changed the module lists.
        If settingsModule Is Nothing Then Return

        ' With a DisplayOrder of 99000, this group sorts after every group with a smaller order
        ' after the re-sort below.
        Dim marbleGroup As New VelratoWorkspaceCommandGroupDefinition With {
            .Key = RibbonPageGroup_Marble.Name,
            .Caption = "مصانع قص الرخام",
            .SourceGroupName = RibbonPageGroup_Marble.Name,
            .DisplayOrder = 99000,
            .SourceGroup = RibbonPageGroup_Marble
        }
        Dim itemOrder = 0
        ' Commands follow the ribbon's link order. itemOrder counts only the commands actually
        ' added, so if the second link is skipped, the third becomes order 1.
        For Each link As BarItemLink In RibbonPageGroup_Marble.ItemLinks
            Dim barItem = link.Item
            ' A link qualifies only if it is one of the four marble items, is not a worker
            ' statement already placed in the reports group, and passes the catalog's command
            ' check.
            If barItem IsNot Nothing AndAlso marbleItemNames.Contains(barItem.Name) AndAlso
               (barItem IsNot BarMarbleWorkerStatement OrElse Not hasMarbleWagesCommand) AndAlso
               WorkspaceCatalogItemCanBeCommand(barItem, Nothing, link) Then
                marbleGroup.Commands.Add(CreateWorkspaceCatalogCommand(barItem, marbleGroup.Caption,
                                                                       itemOrder, link))
                itemOrder += 1
            End If
        Next
        ' An empty marble group is never added.
        If marbleGroup.Commands.Count = 0 Then Return

        settingsModule.Groups.Add(marbleGroup)
        ' The list is rebuilt sorted by DisplayOrder, with ties broken by caption ignoring case
        ' under the current culture.
        settingsModule.Groups = settingsModule.Groups.OrderBy(Function(group) group.DisplayOrder).
            ThenBy(Function(group) group.Caption, StringComparer.CurrentCultureIgnoreCase).
            ToList()
    End Sub
    ''' <summary>
    ''' Runs once the form is shown. Any failure while resuming queued archive indexing is
    ''' swallowed, so it cannot disturb startup.
    ''' </summary>
    Private Sub ResumeArchiveSearchQueue(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Me.Shown
        Try
            SilaArchiveIndexRuntime.ResumeRequested(SilaArchiveCenterRuntime.CreateStore())
        Catch
        End Try
    End Sub

    Private Sub ApplyArchiveCenterSecurity()
        If BarArchiveCenter Is Nothing Then Return
        SetArchiveCenterAvailability(SilaArchiveCenterRuntime.NavigationAvailable())
    End Sub

    ''' <summary>
    ''' Item, page and group follow one flag. The snapshot dictionaries, both workspace and lite,
    ''' are updated only where they already hold the key, so this method never adds entries to them.
    ''' </summary>
    Private Sub SetArchiveCenterAvailability(ByVal allowed As Boolean)
        BarArchiveCenter.Visibility =
            If(allowed, DevExpress.XtraBars.BarItemVisibility.Always,
               DevExpress.XtraBars.BarItemVisibility.Never)
        BarArchiveCenter.Enabled = allowed
        RibbonPageArchive.Visible = allowed
        RibbonGroupArchive.Visible = allowed
        If WorkspaceRibbonItemVisibilityState.ContainsKey(BarArchiveCenter.Name) Then
            WorkspaceRibbonItemVisibilityState(BarArchiveCenter.Name) = BarArchiveCenter.Visibility
        End If
        If WorkspaceRibbonItemEnabledState.ContainsKey(BarArchiveCenter.Name) Then
            WorkspaceRibbonItemEnabledState(BarArchiveCenter.Name) = allowed
        End If
        If WorkspaceRibbonPageVisibleState.ContainsKey(RibbonPageArchive.Name) Then
            WorkspaceRibbonPageVisibleState(RibbonPageArchive.Name) = allowed
        End If
        If WorkspaceRibbonGroupVisibleState.ContainsKey(RibbonGroupArchive.Name) Then
            WorkspaceRibbonGroupVisibleState(RibbonGroupArchive.Name) = allowed
        End If
        If _workspaceLiteItemVisibility.ContainsKey(BarArchiveCenter) Then
            _workspaceLiteItemVisibility(BarArchiveCenter) = BarArchiveCenter.Visibility
        End If
        If _workspaceLitePageVisibility.ContainsKey(RibbonPageArchive) Then
            _workspaceLitePageVisibility(RibbonPageArchive) = allowed
        End If
        If _workspaceLiteGroupVisibility.ContainsKey(RibbonGroupArchive) Then
            _workspaceLiteGroupVisibility(RibbonGroupArchive) = allowed
        End If
    End Sub

    ''' <summary>
    ''' Keeps a single archive window. An open one is reshown if hidden, restored if minimized and
    ''' activated. Otherwise a new one is configured with a fresh store and shown modeless, owned by
    ''' this form.
    ''' </summary>
    Private Sub OpenArchiveCenter(ByVal sender As System.Object,
                                  ByVal e As DevExpress.XtraBars.ItemClickEventArgs) _
        Handles BarArchiveCenter.ItemClick
        If Not SilaArchiveCenterRuntime.CanOpen() Then Return
        Dim existing = Application.OpenForms.OfType(Of FrmArchiveCenter)().FirstOrDefault()
        If existing IsNot Nothing Then
            If Not existing.Visible Then existing.Show()
            If existing.WindowState = FormWindowState.Minimized Then
                existing.WindowState = FormWindowState.Normal
            End If
            existing.Activate()
            Return
        End If
        Dim dialog As New FrmArchiveCenter()
        dialog.Configure(SilaArchiveCenterRuntime.CreateStore())
        dialog.Show(Me)
    End Sub

#End Region

#Region "User Guide"

    ''' <summary>
    ''' The two installs sit in separate Try blocks, so a failure in the guide hook does not stop
    ''' the number hooks from installing.
    ''' </summary>
    Private Sub InstallUserGuideHook(ByVal sender As Object,
                                     ByVal e As EventArgs) _
        Handles Me.Shown
        Try
            SilaGuideAttach.Install()
        Catch
        End Try
        Try
            SilaNumberGlobalHooks.Install()
        Catch
        End Try
    End Sub

    Private Sub BarGuide_ItemClick(ByVal sender As Object,
                                   ByVal e As ItemClickEventArgs) _
        Handles BarGuide.ItemClick
        SilaGuideRuntime.Open(Me, Nothing, False)
    End Sub
    ''' <summary>
    ''' Looks up the item by name, ignoring case. Null or blank names return False, and derived
    ''' guide entries must pass their own check before the workspace usability check applies.
    ''' </summary>
    Friend Function CanOpenGuideBar(ByVal itemName As String) As Boolean
        Dim normalized = itemName
        If String.IsNullOrWhiteSpace(normalized) Then Return False

        Dim item = RibbonControl1.Items.OfType(Of BarItem)().
            FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso
                               candidate.Name.Equals(normalized,
                               StringComparison.OrdinalIgnoreCase))
        If SilaGuideRuntime.IsDerivedEntry(normalized) AndAlso
           Not SilaGuideRuntime.CanUseDerivedEntry(normalized) Then Return False
        Return item IsNot Nothing AndAlso CanUseWorkspaceRibbonItem(item)
    End Function
    ''' <summary>
    ''' Applies the same checks as CanOpenGuideBar, then runs the command. True means the command
    ''' was dispatched, not that it succeeded.
    ''' </summary>
    Friend Function OpenRibbonItemByName(ByVal itemName As String) As Boolean
        Dim normalized = itemName
        If String.IsNullOrWhiteSpace(normalized) Then Return False

        Dim item = RibbonControl1.Items.OfType(Of BarItem)().
            FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso
                               candidate.Name.Equals(normalized,
                               StringComparison.OrdinalIgnoreCase))
        If item Is Nothing Then Return False
        If SilaGuideRuntime.IsDerivedEntry(normalized) AndAlso
           Not SilaGuideRuntime.CanUseDerivedEntry(normalized) Then Return False
        If Not CanUseWorkspaceRibbonItem(item) Then Return False
        If UseSilaWorkspace Then
            ' The home tab is made sure to exist first, because its form is passed as the host for
            ' the command.
            EnsureWorkspaceHomeTab()
            ExecuteWorkspaceRibbonCommand(item, _workspaceHomeForm)
        Else
            item.PerformClick()
        End If
        Return True
    End Function

#End Region

#Region "Religious Calendar"

    ''' <summary>
    ''' Opens the city dialog only when it is needed. It returns early when there is no runtime or
    ''' no city list, and also when the saved override code matches a listed city, ignoring case. An
    ''' override that matches no listed city still opens the dialog.
    ''' </summary>
    Private Sub PromptForReligiousDeviceCity(ByVal runtime As VelratoReligiousRuntimeService)
        Dim selectedCityCode = String.Empty
        If runtime Is Nothing OrElse runtime.Cities.Count = 0 Then Return

        selectedCityCode = runtime.DeviceState.CityOverrideCode
        If Not String.IsNullOrWhiteSpace(selectedCityCode) AndAlso
           runtime.Cities.Any(Function(city) city IsNot Nothing AndAlso
                                  String.Equals(city.Code, selectedCityCode,
                                                StringComparison.OrdinalIgnoreCase)) Then Return

        Using dialog As New FrmSilaReligiousCitySetup(runtime)
            dialog.ShowDialog(Me)
        End Using
    End Sub
    Friend Sub StopReligiousRuntime()
        Dim runtime As VelratoReligiousRuntimeService = Nothing
        ' Invalidate callbacks queued by the retiring runtime before disposing it.
        _religiousRuntimeVersion += 1

        If workspaceHome IsNot Nothing AndAlso Not workspaceHome.IsDisposed Then
            workspaceHome.DetachReligiousRuntime()
        End If

        If religiousPanelClassic IsNot Nothing AndAlso
           Not religiousPanelClassic.IsDisposed Then religiousPanelClassic.DetachRuntime()

        If pnlClassicReligiousHost IsNot Nothing Then pnlClassicReligiousHost.Visible = False

        runtime = _religiousRuntime
        _religiousRuntime = Nothing
        ' Handlers are unhooked before Dispose, so the disposed runtime keeps no reference back to
        ' this form.
        If runtime IsNot Nothing Then
            RemoveHandler runtime.SnapshotChanged, AddressOf ReligiousRuntimeSnapshotChanged
            RemoveHandler runtime.NotificationDue, AddressOf ReligiousRuntimeNotificationDue
            RemoveHandler runtime.DiagnosticChanged, AddressOf ReligiousRuntimeDiagnosticChanged
            runtime.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Both panels receive the same runtime and the same permission flag, computed once. Neither
    ''' religiousPanelClassic nor workspaceHome is null-checked, so both must exist before this is
    ''' called.
    ''' </summary>
    Private Sub AttachReligiousPanels(ByVal runtime As VelratoReligiousRuntimeService)
        Dim canManageCompanySettings = CanManageReligiousCompanySettings()

        religiousPanelClassic.CanManageCompanySettings = canManageCompanySettings
        religiousPanelClassic.AttachRuntime(runtime)
        workspaceHome.AttachReligiousRuntime(runtime, canManageCompanySettings)
        UpdateReligiousPanelWidths()
    End Sub
    Private Function CanManageReligiousCompanySettings() As Boolean
        ' A user whose number converts to 0 may always manage the settings. Anyone else may only
        ' if BarSetting is present, enabled and not hidden, so the rule follows whatever gate was
        ' applied to that button.
        If TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing) = 0 Then Return True

        Return BarSetting IsNot Nothing AndAlso BarSetting.Enabled AndAlso
            BarSetting.Visibility <> BarItemVisibility.Never
    End Function
    Private Sub ReligiousRuntimeSnapshotChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Events from a runtime other than the current one are ignored, as are events arriving
        ' once the form is disposing.
        If IsDisposed OrElse Disposing OrElse sender IsNot _religiousRuntime Then Return

        If InvokeRequired Then
            ' If the handle is being destroyed while the background task completes,
            ' there is no UI left to receive this refresh request safely.
            If IsHandleCreated Then
                Try
                    ' The refresh is queued rather than run on the calling thread. Only an
                    ' InvalidOperationException raised while the form is going away is swallowed;
                    ' any other exception still propagates.
                    BeginInvoke(New MethodInvoker(Sub() UpdateReligiousPanelVisibility()))
                Catch ex As InvalidOperationException When IsDisposed OrElse Disposing OrElse
                                                           Not IsHandleCreated
                End Try
            End If
            Return
        End If

        UpdateReligiousPanelVisibility()
    End Sub
    Private Sub ReligiousRuntimeNotificationDue(ByVal sender As Object,
                                                ByVal scheduledEvent As SilaReligiousScheduledEvent)
        If scheduledEvent Is Nothing OrElse IsDisposed OrElse Disposing OrElse
           sender IsNot _religiousRuntime Then Return

        ' The toast field is read only when the delegate runs, so if it has been cleared by then,
        ' the null-conditional makes the call do nothing.
        Dim updateNotification As MethodInvoker =
            Sub()
                _religiousToast?.Show(scheduledEvent)
            End Sub
        If InvokeRequired Then
            If IsHandleCreated Then
                Try
                    BeginInvoke(updateNotification)
                Catch ex As InvalidOperationException When IsDisposed OrElse Disposing OrElse
                                                           Not IsHandleCreated
                End Try
            End If
            Return
        End If

        ' Already on the UI thread, so the toast is shown directly.
        updateNotification.Invoke()
    End Sub
    Private Sub ReligiousRuntimeDiagnosticChanged(ByVal sender As Object,
                                                  ByVal message As String)
        System.Diagnostics.Trace.WriteLine("Religious runtime: " & message)
    End Sub
    Private Sub ReligiousMainMdiChanged(ByVal sender As Object,
                                        ByVal e As EventArgs) _
        Handles Me.MdiChildActivate
        UpdateClassicReligiousPanelVisibility()
    End Sub
    Private Sub ReligiousMainSizeChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Me.SizeChanged
        UpdateReligiousPanelWidths()
    End Sub
    Private Sub ReligiousMainClosed(ByVal sender As Object,
                                    ByVal e As FormClosedEventArgs) _
        Handles Me.FormClosed
        ' Stopping first unhooks the runtime's events. The toast is then disposed and cleared, so
        ' any notification already queued finds no toast and does nothing.
        StopReligiousRuntime()
        If _religiousToast IsNot Nothing Then
            _religiousToast.Dispose()
            _religiousToast = Nothing
        End If
    End Sub
    Private Sub UpdateClassicReligiousPanelVisibility()
        If pnlClassicReligiousHost Is Nothing OrElse pnlClassicReligiousHost.IsDisposed Then Return

        Dim runtime = _religiousRuntime
        ' The classic card shows only in classic mode, with an initialized runtime, the panel
        ' setting on, the shell not loading, and no active MDI child. Opening any child window
        ' hides it, and MdiChildActivate re-evaluates this.
        Dim desired = runtime IsNot Nothing AndAlso runtime.IsInitialized AndAlso
                      runtime.EffectiveSettings.PanelEnabled AndAlso
                      _shellDisplayState <> SilaMainShellDisplayState.Loading AndAlso
                      Not UseSilaWorkspace AndAlso ActiveMdiChild Is Nothing
        pnlClassicReligiousHost.Visible = desired
        If desired Then
            UpdateReligiousPanelWidths()
            pnlClassicReligiousHost.BringToFront()
        End If
    End Sub
    ''' <summary>
    ''' The classic panel is refreshed first, then the workspace panel gets the same test with the
    ''' mode condition reversed.
    ''' </summary>
    Private Sub UpdateReligiousPanelVisibility()
        UpdateClassicReligiousPanelVisibility()
        Dim runtime = _religiousRuntime
        ' The workspace counterpart of the classic test. UseSilaWorkspace makes the two panels
        ' mutually exclusive.
        Dim desired = runtime IsNot Nothing AndAlso runtime.IsInitialized AndAlso
                      runtime.EffectiveSettings.PanelEnabled AndAlso
                      _shellDisplayState <> SilaMainShellDisplayState.Loading AndAlso
                      UseSilaWorkspace
        workspaceHome.SetReligiousPanelVisible(desired)
    End Sub
    Private Sub UpdateReligiousPanelWidths()
        If pnlClassicReligiousHost Is Nothing OrElse pnlClassicReligiousHost.IsDisposed OrElse
           SidePanelFill Is Nothing OrElse
           SidePanelFill.IsDisposed Then Return

        ' Card size comes from the form's client width, kept at 1 or more. Position comes from
        ' SidePanelFill, anchored bottom-right and clamped to at least the margin. Example: fill
        ' width 800, margin 12, card width 300 gives x = 488, while fill width 200 gives -112,
        ' which is clamped to 12.
        Dim parentWidth = Math.Max(1, ClientSize.Width)
        Dim cardSize = SilaReligiousPanelLayoutPolicy.GetHorizontalCardSize(Me, parentWidth)
        Dim cardMargin = SilaReligiousPanelLayoutPolicy.GetBottomRightMargin(Me)

        pnlClassicReligiousHost.Size = cardSize
        pnlClassicReligiousHost.Location =
            New Point(Math.Max(cardMargin, SidePanelFill.ClientSize.Width - cardMargin - cardSize.Width),
                      Math.Max(cardMargin, SidePanelFill.ClientSize.Height - cardMargin - cardSize.Height))
    End Sub

#End Region

#Region "Order Reminders"

    Friend Sub StartReminderRuntime()
        ' Nothing starts while the shell is loading or the form is going away.
        If IsDisposed OrElse Disposing OrElse _shellDisplayState = SilaMainShellDisplayState.Loading Then Return

        ' Stopping first lets repeated calls restart cleanly with a fresh session key and
        ' eligibility check.
        StopReminderRuntime()
        _reminderSessionKey = VelratoSessionContext.Current.CacheKey
        _storeOrderBackgroundActive =
            SilaStoreOrderNotifications.CanReceive(ReminderConnectionString(),
                                                   VelratoWorkspaceAuthorizationService.CurrentUserNumber())
        EnableResidentTray()
        ' The timer and its Tick handler are created only once, so restarts never attach a second
        ' handler. 4000 ms means a tick every four seconds.
        If _reminderTimer Is Nothing Then
            _reminderTimer = New Timer()
            AddHandler _reminderTimer.Tick, AddressOf ReminderTimerTick
        End If
        _reminderTimer.Interval = 4000
        _reminderTimer.Start()
    End Sub
    ''' <summary>
    ''' The timer is kept for reuse rather than disposed. The background flag is cleared before the
    ''' tray is refreshed, so the tray reflects the stopped state.
    ''' </summary>
    Friend Sub StopReminderRuntime()
        If _reminderTimer IsNot Nothing Then _reminderTimer.Stop()
        _storeOrderBackgroundActive = False
        EnableResidentTray()
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no module object or connection, and turns a null
    ''' connection string into an empty one before trimming.
    ''' </summary>
    Private Function ReminderConnectionString() As String
        If TelvaBexModule.OBJ Is Nothing OrElse TelvaBexModule.OBJ.SQLconn Is Nothing Then _
            Return ""
        Return If(TelvaBexModule.OBJ.SQLconn.ConnectionString, "").Trim()
    End Function

#End Region

End Class
